''' <summary>
''' Mode of the network editor. The program switches between edit, distribution-board plan and
''' print areas; the other members keep values of their own. The aliases are the spellings the
''' callers use for the same three modes.
''' </summary>
Public Enum EditorModus
    Bearbeiten = 0
    Verteiler = 1
    Drucken = 2
    Einfügen = 3
    Ansicht = 4
    Fehlersuche = 5
    Verschieben = 6

    Bearbeitung = Bearbeiten
    Edit = Bearbeiten
    EditModus = Bearbeiten
    EditAnlage = Bearbeiten

    Verteilerplan = Verteiler
    VerteilerModus = Verteiler
    Verteilung = Verteiler
    TopologieEditieren = Verteiler
    Auswahl = Verteiler
    EditProjekt = Verteiler

    Druckbereich = Drucken
    BereichModus = Drucken
    Bereichseinteilung = Drucken
    eAuswaehlen = Drucken
End Enum
