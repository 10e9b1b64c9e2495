''' <summary>
''' Leitermaterial (Cu, Al)
''' </summary>
Public Class Leitermaterial
  Private _ID As Integer
  Private _Bezeichnung As String
  ''' <summary>
  ''' Read back through RhoStrich; set only in the constructor, like every field of this class.
  ''' </summary>
  Private _rhoStrich As Double
  Private _alpha20Temp As Double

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

  Public ReadOnly Property RhoStrich As Double
    Get
      Return _rhoStrich
    End Get
  End Property

  Public ReadOnly Property Alpha20Temp As Double
    Get
      Return _alpha20Temp
    End Get
  End Property
  Sub New(ByVal id As Integer, ByVal bez As String, ByVal RhoStrich As Double, alpha20Temp As Double)
    _ID = id
    _Bezeichnung = bez
    ' The parameter RhoStrich shadows the property of the same name, so this stores the argument,
    ' not the current property value.
    _rhoStrich = RhoStrich
    _alpha20Temp = alpha20Temp
  End Sub
End Class
