''' <summary>
''' OK is 0 and therefore the default; VerteilerObjekt draws OK in black and Fehler in red.
''' </summary>
Public Enum VAPStatus
    OK
    Fehler
End Enum
