''' <summary>
''' Immutable record of one IsoMaterial row: its ID, Bezeichnung and Erlaeuterung plus a Double
''' exposed as LeitungstemperaturZulaessig, all set only by the constructor. The constructor takes
''' them in the order id, bez, erlaeuterung, zulTemp, which differs from the field order, so callers
''' must pass the temperature last.
''' </summary>
Public Class IsoMaterial
    Private _ID As Integer
    Private _zulTemp As Double
    Private _Bezeichnung As String
    Private _Erlaeuterung As String

    Public ReadOnly Property ID As Integer
        Get
            Return (Me._ID)
        End Get
    End Property

    Public ReadOnly Property LeitungstemperaturZulaessig As Double
        Get
            Return (Me._zulTemp)
        End Get
    End Property

    Public ReadOnly Property Bezeichnung As String
        Get
            Return (Me._Bezeichnung)
        End Get
    End Property

    Public ReadOnly Property Erlaeuterung As String
        Get
            Return (Me._Erlaeuterung)
        End Get
    End Property

    Public Sub New(ByVal id As Integer, ByVal bez As String, ByVal erlaeuterung As String, ByVal zulTemp As Double)
        Me._ID = id
        Me._Bezeichnung = bez
        Me._Erlaeuterung = erlaeuterung
        Me._zulTemp = zulTemp
    End Sub

End Class
