''' <summary>
''' Holds one Betriebsart ID and gets its text from the shared Bezeichnung lookup. 0 gives "Dreh-
''' oder Wechselstrom", 1 and 2 (and any negative value) give "Wechselstrom", and every ID above 2,
''' such as 3, 4 or 5, gives "Drehstrom". The instance property passes its own ID to that lookup.
''' </summary>
Public Class Betriebsart
    Private _ID As Nullable(Of Integer)
    Public ReadOnly Property ID As Integer
        Get
            Return CInt(_ID)
        End Get
    End Property
    Public ReadOnly Property Bezeichnung As String
        Get
            Return Bezeichnung(Me.ID)
        End Get
    End Property
    Public Shared ReadOnly Property Bezeichnung(ByVal ID As Integer) As String
        Get
            If ID = 0 Then
                Return "Dreh- oder Wechselstrom"
            Else
                If ID <= 2 Then
                    Return "Wechselstrom"
                Else
                    Return "Drehstrom"
                End If
            End If
        End Get
    End Property

    Public Sub New(ByVal id As Integer)
        '0:DS/WS, 1: WS, 2:WS ZW, 3: 3 AD, 4: 3 ZW, 5: DS
        _ID = id
    End Sub
End Class
