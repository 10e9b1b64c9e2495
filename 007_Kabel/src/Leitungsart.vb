

''' <summary>
''' Leitungsarten NYM, NYY, NYA, NYAF, NYAM, ...
''' </summary>
Public Class Leitungsart
  ''' <summary>
  ''' Integer key; together with Bezeichnung and Erlaeuterung it is fixed by the constructor and
  ''' never changes afterwards, since every property is read-only.
  ''' </summary>
  Private _ID As Integer
  Private _Bezeichnung As String
  Private _Erlaeuterung As String

  Public ReadOnly Property ID As Integer
    Get
      Return _ID
    End Get
  End Property

  Public ReadOnly Property Bezeichnung As String
    Get
      Return _Bezeichnung
    End Get
  End Property
  Public ReadOnly Property Erlaeuterung As String
    Get
      Return _Erlaeuterung
    End Get
  End Property


  Sub New(ByVal id As Integer, ByVal bez As String, ByVal erlaeuterung As String)
    _ID = id
    _Bezeichnung = bez
    _Erlaeuterung = erlaeuterung
  End Sub
End Class
