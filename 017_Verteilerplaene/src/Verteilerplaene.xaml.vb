''' <summary>
''' Declares N and PE as the VAP_Klemmenblock types, plus the seven VAP_Pruefungsart values.
''' </summary>
Public Enum VAP_KlemmenblockTyp
    N
    PE
End Enum

Public Enum VAP_Pruefungsart
    Platzierung
    Positionierung
    AnordnungReiheneinbaumodul
    AnordnungZaehler
    Ueberlappung
    AnordnungHutschinene
    PEKlemmenzahl
End Enum
