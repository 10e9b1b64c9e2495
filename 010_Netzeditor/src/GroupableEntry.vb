''' <summary>
''' Gives entries a group key and a way to compare it. Gruppe joins GruppenID and GruppenBezeichnung
''' into one string: ID 5 with name "A" gives "5#A", ID 0 gives just "A", and a missing name gives
''' Nothing. GruppenGleich compares two entries by that key and treats null and empty keys as equal
''' to each other but never equal to a non-empty key. Subclasses may override the row counts, which
''' default to 1.
''' </summary>
Public MustInherit Class GroupableEntry
    Public ReadOnly Property Gruppe As String
        Get
            If GruppenBezeichnung Is Nothing Then
                Return Nothing
            ElseIf GruppenID = 0 Then
                Return GruppenBezeichnung
            Else
                Return GruppenID & "#" & GruppenBezeichnung
            End If
        End Get
    End Property
    'Allgemeine Def
    Public Overridable Property GruppenID As Integer = 0
    Public Overridable Property GruppenBezeichnung As String = Nothing
    Public Overridable ReadOnly Property AnzahlZeilen As Short
        Get
            Return 1
        End Get
    End Property
    Public Overridable ReadOnly Property AnzahlGruppenZeilen As Short
        Get
            Return 1
        End Get
    End Property
    'Allgemein: Rückgabe true, wenn Gruppen gleich sind
    Public Shared Function GruppenGleich(Gruppe1 As GroupableEntry, Gruppe2 As GroupableEntry) As Boolean
        If String.IsNullOrEmpty(Gruppe1.Gruppe) Then
            If String.IsNullOrEmpty(Gruppe2.Gruppe) Then
                Return True
            Else
                Return False
            End If
        Else
            If String.IsNullOrEmpty(Gruppe2.Gruppe) Then
                Return False
            End If
            Return Gruppe1.Gruppe.Equals(Gruppe2.Gruppe)
        End If
    End Function

End Class
