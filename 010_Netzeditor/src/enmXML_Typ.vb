''' <summary>
''' Values run 0 to 3 in declaration order, so inserting a member shifts the later ones.
''' </summary>
Public Enum enmXML_Typ
    ELEKTROmanager
    DDS_CAD
    GMC_Profitest
    Sonel
End Enum
