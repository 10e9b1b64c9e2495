''' <summary>
''' Stores a transformer's U0 and XT and registers U0, U12 and XT with clsMain.ESB under "U_0",
''' "U_12" and "X_T". U12 is −U0·√3; for example, U0 = 230 gives about −398.4.
''' </summary>
Public Class clsTrafo
    Private _U0 As Double
    Private _XT As Double

    Public Sub New(ByVal _U0 As Double, ByVal _XT As Double)
        Me._U0 = _U0
        Me._XT = _XT
        clsMain.ESB.Add("U_0", "U", "0", "V", AddressOf U0)
        clsMain.ESB.Add("U_12", "U", "12", "V", AddressOf U12)
        clsMain.ESB.Add("X_T", "X", "T", "Ω", AddressOf XT)
    End Sub
    Public Function U0() As Double
        Return _U0
    End Function
    Public Function U12() As Double
        Return -_U0 * Math.Sqrt(3)
    End Function

    Public Function XT() As Double
        Return _XT
    End Function

End Class
