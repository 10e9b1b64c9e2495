''' <summary>
''' Immutable record of one arrangement: its numeric ID, its Erlaeuterung and the RefVAID it was
''' read for, all fixed by the constructor. clsKabelDB.GetAnordnungen creates these, and
''' GetHaeufFaktoren queries by the ID written as quoted text.
''' </summary>
Public Class Anordnung
    Private _ID As Integer
    Private _Erlaeuterung As String
    Private _RefVAID As String

    Public ReadOnly Property ID As Integer
        Get
            Return Me._ID
        End Get
    End Property

    Public ReadOnly Property Erlaeuterung As String
        Get
            Return Me._Erlaeuterung
        End Get
    End Property

    Public ReadOnly Property RefVAID As String
        Get
            Return Me._RefVAID
        End Get
    End Property

    Public Sub New(id As Integer, erlaeuterung As String, refVAID As String)
        Me._ID = id
        Me._Erlaeuterung = erlaeuterung
        Me._RefVAID = refVAID
    End Sub

End Class
