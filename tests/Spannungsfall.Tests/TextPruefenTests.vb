Imports System.Runtime.Serialization
Imports InstromKernel
Imports Spannungsfall

Public Class TextPruefenTests

    Public Sub New()
        ' German culture lets "2,5" parse as 2.5.
        CultureInfo.CurrentCulture = New CultureInfo("de-DE")
        ' clsResourcen without its database (its constructor would open one): every text comes
        ' back as its ID with the placeholders filled.
        clsEingaben.InitResource(CType(FormatterServices.GetUninitializedObject(GetType(clsResourcen)), clsResourcen))
    End Sub

    <Fact>
    Public Sub Eingabe_im_Bereich_wird_uebernommen()
        Dim Wert As Double, Meldung As String = Nothing
        ' A value inside 0 to 10 is taken over, returns True and leaves Meldung Nothing.
        Assert.True(clsEingaben.TextPruefen("2,5", Wert, Meldung, 0, 10))
        Assert.Equal(2.5, Wert)
        Assert.Null(Meldung)
    End Sub

    <Fact>
    Public Sub Grenzen_begrenzen_den_Wert_mit_Meldung()
        Dim Wert As Double, Meldung As String = Nothing
        ' Below the minimum the call returns False, yet Wert is still set, clamped to 1, and the
        ' limit is filled into the message.
        Assert.False(clsEingaben.TextPruefen("0,5", Wert, Meldung, 1, 10))
        Assert.Equal(1.0, Wert)
        Assert.Equal("Wert kann nicht kleiner als 1 sein!", Meldung)

        ' Above the maximum Wert is clamped to 10 in the same way.
        Assert.False(clsEingaben.TextPruefen("12", Wert, Meldung, 1, 10))
        Assert.Equal(10.0, Wert)
        Assert.Equal("Wert kann nicht größer als 10 sein!", Meldung)
    End Sub

    <Fact>
    Public Sub NaN_schaltet_die_Grenze_ab()
        Dim Wert As Double, Meldung As String = Nothing
        ' NaN as the minimum switches off the lower limit, so -5 is accepted unchanged.
        Assert.True(clsEingaben.TextPruefen("-5", Wert, Meldung, Double.NaN))
        Assert.Equal(-5.0, Wert)
    End Sub

    <Fact>
    Public Sub Fehlende_und_ungueltige_Eingabe()
        Dim Wert As Double, Meldung As String = Nothing
        ' Empty text and text that is not a number give different messages, and both return False.
        Assert.False(clsEingaben.TextPruefen("", Wert, Meldung))
        Assert.Equal("Fehlende Angaben", Meldung)
        Assert.False(clsEingaben.TextPruefen("abc", Wert, Meldung))
        Assert.Equal("Ungültige Angaben", Meldung)
    End Sub

End Class
