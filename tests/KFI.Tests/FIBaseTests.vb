''' <summary>
''' Checks the trip times of clsFIBase through the local subclass FI, whose UpdateSystem does
''' nothing. With a rated residual current of 0.03, a current of 0.02 gives -1 with kind Keine.
''' Exactly 0.03 gives 0.04 with Kennlinie, and 0.5 gives 0.04 with sofort. When the breaker is not
''' present (Vorhanden False), 0.5 gives -1 with kind unendlich.
''' </summary>
Public Class FIBaseTests

    ''' <summary>
    ''' 012's clsFI does not load under Mono (its UpdateSystem reaches clsMain, which holds WPF pages).
    ''' </summary>
    Private Class FI
        Inherits clsFIBase
        Public Sub New(Strom_IdN As Double, Vorhanden As Boolean)
            MyBase.New(Strom_IdN, Vorhanden)
        End Sub
        Protected Overrides Sub UpdateSystem()
        End Sub
    End Class

    <Fact>
    Public Sub FI_loest_ab_Bemessungsfehlerstrom_aus()
        Dim Schalter As New FI(0.03, True)
        Dim Art As clsFIBase.enmFIAbschaltzeit
        Assert.Equal(-1.0, Schalter.Ausschaltzeit(0.02, Art))
        Assert.Equal(clsFIBase.enmFIAbschaltzeit.Keine, Art)
        Assert.Equal(0.04, Schalter.Ausschaltzeit(0.03, Art))
        Assert.Equal(clsFIBase.enmFIAbschaltzeit.Kennlinie, Art)
        Assert.Equal(0.04, Schalter.Ausschaltzeit(0.5, Art))
        Assert.Equal(clsFIBase.enmFIAbschaltzeit.sofort, Art)
    End Sub

    <Fact>
    Public Sub Ohne_FI_keine_Abschaltung()
        Dim Art As clsFIBase.enmFIAbschaltzeit
        Assert.Equal(-1.0, New FI(0.03, False).Ausschaltzeit(0.5, Art))
        Assert.Equal(clsFIBase.enmFIAbschaltzeit.unendlich, Art)
    End Sub

End Class
