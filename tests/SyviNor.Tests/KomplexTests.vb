''' <summary>
''' Tests Komplex arithmetic and its polar form. The operators return new instances: (3+j4)(1-j2) =
''' 11-j2, dividing by 1-j2 gives back 3+j4, and changing the sum's Re leaves a and b untouched.
''' Setting Betrag or Winkel keeps the other polar part and raises ChangeEvent once each, so two
''' changes count 2. ToString under German culture converts back through CType to the same parts. A
''' format string applies to both parts.
''' </summary>
Public Class KomplexTests

    <Fact>
    Public Sub Arithmetik_liefert_neue_Instanzen()
        Dim a As Komplex = Komplex.FromKartesisch(3, 4)
        Dim b As Komplex = Komplex.FromKartesisch(1, -2)
        Dim p As Komplex = a * b
        Assert.Equal(11.0, p.Re, 9)
        Assert.Equal(-2.0, p.Im, 9)
        Dim q As Komplex = p / b
        Assert.Equal(3.0, q.Re, 9)
        Assert.Equal(4.0, q.Im, 9)
        Assert.Equal(6.0, (a - b).Im, 9)
        Assert.Equal(2.0, (-b).Im, 9)
        Assert.Equal(1.5, (a / 2).Re, 9)
        Assert.Equal(6.0, (2 * a).Re, 9)
        Assert.Equal(-4.0, a.GetKonjugiert.Im, 9)
        Dim s As Komplex = a + b
        s.Re = 100
        Assert.Equal(3.0, a.Re, 9)
        Assert.Equal(1.0, b.Re, 9)
    End Sub

    <Fact>
    Public Sub Polarform_und_ChangeEvent()
        Dim k As Komplex = Komplex.FromPolar(2, Math.PI / 2)
        Assert.Equal(0.0, k.Re, 9)
        Assert.Equal(2.0, k.Im, 9)
        Dim Aenderungen As Integer = 0
        AddHandler k.ChangeEvent, Sub(sender) Aenderungen += 1
        k.Betrag = 5
        Assert.Equal(5.0, k.Im, 9)
        k.Winkel = Math.PI
        Assert.Equal(-5.0, k.Re, 9)
        Assert.Equal(5.0, k.Betrag, 9)
        Assert.Equal(2, Aenderungen)
    End Sub

    <Fact>
    Public Sub Textform_liest_sich_zurueck()
        CultureInfo.CurrentCulture = New CultureInfo("de-DE")
        For Each k As Komplex In {Komplex.FromKartesisch(1.25, -0.5), Komplex.FromKartesisch(-3.0E-05, 7)}
            Dim z As Komplex = CType(k.ToString, Komplex)
            Assert.Equal(k.Re, z.Re)
            Assert.Equal(k.Im, z.Im)
        Next
        Assert.Equal("1,250 - j0,500", Komplex.FromKartesisch(1.25, -0.5).ToString("0.000", CultureInfo.CurrentCulture))
    End Sub

End Class
