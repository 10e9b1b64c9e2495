''' <summary>
''' OK is 0 and therefore the default; VerteilerObjekt draws OK in black and Fehler in red.
''' The distribution-board plan spells the same two states Unveraendert/keiner/Bewegen and
''' Geloescht/fehler, which are aliases here.
''' </summary>
Public Enum VAPStatus
    OK
    Fehler

    Unveraendert = OK
    keiner = OK
    Bewegen = OK
    Geloescht = Fehler
End Enum
