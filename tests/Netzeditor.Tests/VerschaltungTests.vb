''' <summary>
''' Checks the conductor rules of clsVerschaltung. AnzahlLeiter counts set flags (L1 Or L3 gives 2)
''' or true arguments. IstVerschaltung_ok accepts L1+L3 within the three-phase set but rejects it
''' against L2 alone. GetBetriebsartID maps 3 to 3 and 1 to 2, and Schutzleiter names the enmPEN
''' values.
''' </summary>
Public Class VerschaltungTests

    <Fact>
    Public Sub Leiterregeln()
        Dim L1L3 = clsVerschaltung.LeiterFlags.L1 Or clsVerschaltung.LeiterFlags.L3
        Assert.Equal(2S, clsVerschaltung.AnzahlLeiter(L1L3))
        Assert.Equal(3S, clsVerschaltung.AnzahlLeiter(True, True, True))
        Assert.True(clsVerschaltung.IstVerschaltung_ok(CType(clsVerschaltung.LeiterDreiphasig, clsVerschaltung.LeiterFlags), L1L3))
        Assert.False(clsVerschaltung.IstVerschaltung_ok(L1L3, clsVerschaltung.LeiterFlags.L2))
        Assert.Equal(3, clsVerschaltung.GetBetriebsartID(3))
        Assert.Equal(2, clsVerschaltung.GetBetriebsartID(1))
        Assert.Equal("N-PE", clsVerschaltung.Schutzleiter(clsVerschaltung.enmPEN.N_PE))
        Assert.Equal("PE", clsVerschaltung.Schutzleiter(clsVerschaltung.enmPEN.enmPE))
    End Sub

End Class
