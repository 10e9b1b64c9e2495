''' <summary>
''' Values run 0 to 4 in declaration order, so inserting a member shifts the later ones.
''' </summary>
Public Enum enmXML_Typ
    ELEKTROmanager
    DDS_CAD
    GMC_Profitest
    Sonel
    Unknown
End Enum
