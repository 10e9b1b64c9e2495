''' <summary>
''' Ausgabe der VDE 0298-4 für die Strombelastbarkeit. Gespeichert wird 0 für die alte Ausgabe,
''' jeder andere Wert gilt als die neue. VDE3/VDE4 sind die Schalter des
''' Strombelastbarkeitsfensters: VDE3 zeigt die Verlegearten mit "D" (die von VDE_2013_06), VDE4
''' die mit "D_2003" (die von VDE_2003_08), wie KabelReferenz.RefVerlegearten sie liefert.
''' </summary>
Public Enum enmVDE_298
    VDE_2003_08 = 0
    Veraltet = 0
    vor_Inkrafttreten = 0
    VDE4 = 0
    VDE_2013_06 = 1
    Aktuell = 1
    ed16 = 1
    VDE3 = 1
End Enum
