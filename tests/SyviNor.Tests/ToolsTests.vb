''' <summary>
''' Tests unit formatting and number reading in clsTools and the numeric helpers in clsMathe.
''' FormatEinheit chooses a prefix: 12345 V gives 12,345 kV, and with Power 2 a prefix step is
''' 1000², so 2000000 m² gives 2 km². FindNumber takes the number before "mm". PegasusMethode must
''' converge to √65 ≈ 8.06 within 5 s. Runden_10_max rounds toward positive infinity (-35 to -10),
''' and the 2-5-10 rounding reports the chosen mantissa in m.
''' </summary>
Public Class ToolsTests

    <Fact>
    Public Sub Zahlen_mit_Einheit_formatieren_und_lesen()
        CultureInfo.CurrentCulture = New CultureInfo("de-DE")
        Assert.Equal("12,345 kV", clsTools.FormatEinheit(12345, "V"))
        Assert.Equal("2 km²", clsTools.FormatEinheit(2000000, "m²", Power:=2))
        Assert.Equal("470 mA", clsTools.FormatEinheit(0.47, "A", UnzulaessigerPraeffix:="k"))
        Assert.Equal(4700.0, clsTools.ParseEinheit("4,7 kΩ", "Ω"), 9)
        Assert.Equal(1.5, clsTools.GetDouble("1,5"))
        Dim Zahl As Double
        Dim Ausdruck As String = "NYM 3x1,5 mm²"
        Assert.True(clsTools.FindNumber(Ausdruck, Zahl, "mm"))
        Assert.Equal(1.5, Zahl)
    End Sub

    <Fact>
    Public Sub Pegasus_endet_bei_Wurzel_ueber_8()
        Dim X As Double
        Dim Lauf = Threading.Tasks.Task.Run(Function() clsMathe.PegasusMethode(-65, 0, 1, 0, 0, 100, X))
        Assert.True(Lauf.Wait(5000))
        Assert.Equal(Math.Sqrt(65), X, 12)
    End Sub

    <Fact>
    Public Sub Runden_auf_Zehnerpotenzen_und_2_5_10()
        Dim m As Integer
        Assert.Equal(100.0, clsMathe.Runden_10_max(35))
        Assert.Equal(-10.0, clsMathe.Runden_10_max(-35))
        Assert.Equal(-100.0, clsMathe.Runden_10_min(-35))
        Assert.Equal(50.0, clsMathe.Runden_2_5_10_max(35, m), 9)
        Assert.Equal(5, m)
        Assert.Equal(20.0, clsMathe.Runden_2_5_10_min(35, m), 9)
        Assert.Equal(2, m)
    End Sub

End Class
