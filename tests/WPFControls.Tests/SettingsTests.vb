''' <summary>
''' Tests the Settings accessors, which store values as culture-independent text. Under German
''' culture, 1.5 is stored as "1.5" and a Komplex as "0.25 - j1.5", and both read back unchanged. A
''' value written with Str can be read with Int ("2" gives 2). Reading an unknown key throws
''' KeyNotFoundException instead of returning a default.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub Komplex_wird_ueber_seine_Textform_gespeichert()
        CultureInfo.CurrentCulture = New CultureInfo("de-DE")
        Settings.Komplex("Test.Impedanz") = Komplex.FromKartesisch(0.25, -1.5)
        Assert.Equal("0.25 - j1.5", Settings.Str("Test.Impedanz"))
        Dim z As Komplex = Settings.Komplex("Test.Impedanz")
        Assert.Equal(0.25, z.Re)
        Assert.Equal(-1.5, z.Im)
    End Sub

    <Fact>
    Public Sub Zahlen_werden_kulturunabhaengig_gespeichert()
        CultureInfo.CurrentCulture = New CultureInfo("de-DE")
        Settings.Dbl("Test.Faktor") = 1.5
        Assert.Equal("1.5", Settings.Str("Test.Faktor"))
        Assert.Equal(1.5, Settings.Dbl("Test.Faktor"))
        Settings.Str("Test.Faktor") = "2"
        Assert.Equal(2, Settings.Int("Test.Faktor"))
    End Sub

    <Fact>
    Public Sub Unbekannter_Schluessel_wirft()
        Assert.Throws(Of Collections.Generic.KeyNotFoundException)(Function() Settings.Str("Test.Fehlt"))
    End Sub

End Class
