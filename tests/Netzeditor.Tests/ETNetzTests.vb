''' <summary>
''' Checks that clsETNetz.GetGeraeteKennung and GetClassID_from_GK undo each other for every
''' clsDef.enmClassID value. Values whose code is "?" are skipped, because "?" maps back to
''' unbekannt and not to the value itself. The second test lists the ordered class pairs
''' IsValidConnection accepts along the chain in its comment. It also asserts that the reverse step
''' Verbraucher to Verteilung and Zweig to Zweig are rejected.
''' </summary>
Public Class ETNetzTests

    <Fact>
    Public Sub Geraetekennung_und_ClassID_sind_Umkehrungen()
        For Each id As clsDef.enmClassID In [Enum].GetValues(GetType(clsDef.enmClassID))
            Dim gk As String = clsETNetz.GetGeraeteKennung(id)
            If gk <> "?" Then Assert.Equal(id, clsETNetz.GetClassID_from_GK(gk))
        Next
        Assert.Equal("FI", clsETNetz.GetGeraeteKennung(clsDef.enmClassID.Sicherung_FI))
        Assert.Equal(clsDef.enmClassID.unbekannt, clsETNetz.GetClassID_from_GK("?"))
    End Sub

    <Fact>
    Public Sub Gueltige_Verbindungen_im_Netz()
        ' Einspeisung -> Verteilung -> Zweig -> Verteilung -> Verbraucher
        Assert.True(clsETNetz.IsValidConnection(clsDef.enmClassID.Netzeinspeisung, clsDef.enmClassID.Verteilung))
        Assert.True(clsETNetz.IsValidConnection(clsDef.enmClassID.Verteilung, clsDef.enmClassID.Zweig))
        Assert.True(clsETNetz.IsValidConnection(clsDef.enmClassID.Zweig, clsDef.enmClassID.Verteilung))
        Assert.True(clsETNetz.IsValidConnection(clsDef.enmClassID.Verteilung, clsDef.enmClassID.Verbraucher))
        Assert.False(clsETNetz.IsValidConnection(clsDef.enmClassID.Verbraucher, clsDef.enmClassID.Verteilung))
        Assert.False(clsETNetz.IsValidConnection(clsDef.enmClassID.Zweig, clsDef.enmClassID.Zweig))
    End Sub

End Class
