''' <summary>
''' Tests the static resistor helpers of clsSchaltung. Reihe adds its arguments but never goes past
''' 10000000, so 6000000 + 6000000 gives 10000000. Parallel with one zero branch gives 0.
''' Stromteilung with two zero branches splits the current evenly.
''' </summary>
Public Class SchaltungTests

    <Fact>
    Public Sub Reihe_summiert_bis_zum_Unterbruch()
        Assert.Equal(6.0, clsSchaltung.Reihe(1, 2, 3))
        Assert.Equal(10000000.0, clsSchaltung.Reihe(6000000, 6000000))
    End Sub

    <Fact>
    Public Sub Parallel_und_Stromteilung()
        Assert.Equal(2.0, clsSchaltung.Parallel(6, 3), 9)
        Assert.Equal(0.0, clsSchaltung.Parallel(5, 0))
        Dim I1, I2 As Double
        clsSchaltung.Stromteilung(10, 2, 3, I1, I2)
        Assert.Equal(6.0, I1, 9)
        Assert.Equal(4.0, I2, 9)
        clsSchaltung.Stromteilung(10, 0, 0, I1, I2)
        Assert.Equal(5.0, I1)
        Assert.Equal(5.0, I2)
    End Sub

    <Fact>
    Public Sub Stern_Dreieck_mit_Kurzschluessen()
        Dim R12, R23, R31 As Double
        clsSchaltung.Dreieck(1, 2, 4, R12, R23, R31)
        ' Star to delta: S = 1·2 + 2·4 + 4·1 = 14, and each delta resistor is S over the opposite
        ' star arm, giving 14/4, 14/1 and 14/2; a zero arm yields 10000000 opposite it.
        Assert.Equal({3.5, 14.0, 7.0}, {R12, R23, R31})
        clsSchaltung.Dreieck(0, 2, 3, R12, R23, R31)
        Assert.Equal({2.0, 10000000.0, 3.0}, {R12, R23, R31})
        clsSchaltung.Dreieck(1, 0, 3, R12, R23, R31)
        Assert.Equal({1.0, 3.0, 10000000.0}, {R12, R23, R31})
        clsSchaltung.Dreieck(1, 2, 0, R12, R23, R31)
        Assert.Equal({10000000.0, 2.0, 1.0}, {R12, R23, R31})
        clsSchaltung.Dreieck(0, 0, 0, R12, R23, R31)
        Assert.Equal({0.0, 0.0, 0.0}, {R12, R23, R31})
    End Sub

End Class
