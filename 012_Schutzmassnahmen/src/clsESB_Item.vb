''' <summary>
''' Holds one named quantity: its two label parts K1 and K2, a unit, and either a stored number or a
''' delegate that computes it on each read. GetWert prefers the delegate whenever one is bound.
''' Reset only clears the stored number to NaN, so delegate-backed items keep reporting live values.
''' AnzeigeString formats the current value for display.
''' </summary>
Public Class clsESB_Item
    Private _K1 As String
    Private _K2 As String
    Private _Einheit As String
    ''' <summary>
    ''' When set, this overrides the stored value on every read.
    ''' </summary>
    Public WertDelegate As BestimmeWert = Nothing
    Delegate Function BestimmeWert() As Double
    Private _Wert As Double
    ''' <summary>
    ''' Shared by all items: any magnitude below this limit is shown as approximately zero. Changing
    ''' it affects every instance.
    ''' </summary>
    Public Shared Nullwertgrenze As Double = 1.0E-06
    Private Shared SignificantDigits As Integer = 3

    Public Property K1 As String
        Get
            Return _K1
        End Get
        Set(value As String)
            _K1 = value
        End Set
    End Property
    Public Property K2 As String
        Get
            Return _K2
        End Get
        Set(value As String)
            _K2 = value
        End Set
    End Property
    Public Property Einheit As String
        Get
            Return _Einheit
        End Get
        Set(value As String)
            _Einheit = value
        End Set
    End Property
    Public WriteOnly Property SetWert() As Double
        Set(value As Double)
            _Wert = value
        End Set
    End Property
    Public ReadOnly Property GetWert() As Double
        Get
            If WertDelegate IsNot Nothing Then
                Return WertDelegate()
            Else
                Return _Wert
            End If
        End Get
    End Property
    Public Sub New(ByVal K1 As String, ByVal K2 As String, ByVal Einheit As String, ByVal Wert As Double)
        Me.K1 = K1
        Me.K2 = K2
        Me.Einheit = Einheit
        Me.SetWert = Wert
    End Sub
    Public Sub New(ByVal K1 As String, ByVal K2 As String, ByVal Einheit As String, ByVal WertDelegate As BestimmeWert)
        Me.K1 = K1
        Me.K2 = K2
        Me.Einheit = Einheit
        Me.WertDelegate = WertDelegate
    End Sub
    Public Sub New(ByVal K1 As String, ByVal K2 As String, ByVal Einheit As String, ByVal WertDelegate As BestimmeWert, ByVal Wert As Double)
        Me.K1 = K1
        Me.K2 = K2
        Me.Einheit = Einheit
        Me.WertDelegate = WertDelegate
        Me.SetWert = Wert
    End Sub
    Public Function AnzeigeString() As String
        Dim wert As Double = GetWert
        ' Exactly 0 gives "=0" plus the unit, 5e-7 gives "≈0", and anything else is formatted to
        ' three significant digits.
        If wert = 0 Then
            Return "=0" & Einheit
        ElseIf Math.Abs(wert) < Nullwertgrenze Then
            Return "≈0" & Einheit
        Else
            Return "=" & SyviNor.clsTools.FormatEinheit(wert, Einheit, "", "", "", SignificantDigits, 1.0E-20, 1)
        End If
    End Function
    Public Sub Reset()
        ' The delegate, if any, is untouched.
        _Wert = Double.NaN
    End Sub
End Class
