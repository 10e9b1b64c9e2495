''' <summary>
''' Checks the protocol codes clsNetzEditorLog.EA_Typ returns for clsNetzBearbeiten.enmEinfuegen.
''' nicht_erlaubt gives "?", and the loop asserts that no other value gives "?". Comparing the count
''' with the Distinct count proves that no two values share a code.
''' </summary>
Public Class NetzEditorLogTests

    <Fact>
    Public Sub Einfuegetypen_haben_eindeutige_Kuerzel_fuer_das_Protokoll()
        Assert.Equal("Zv", clsNetzEditorLog.EA_Typ(clsNetzBearbeiten.enmEinfuegen.Zweig_davor))
        Assert.Equal("Zh", clsNetzEditorLog.EA_Typ(clsNetzBearbeiten.enmEinfuegen.Zweig_dahinter))
        Assert.Equal("?", clsNetzEditorLog.EA_Typ(clsNetzBearbeiten.enmEinfuegen.nicht_erlaubt))
        ' Every insert kind other than nicht_erlaubt has its own abbreviation.
        Dim kuerzel As New List(Of String)
        For Each typ As clsNetzBearbeiten.enmEinfuegen In [Enum].GetValues(GetType(clsNetzBearbeiten.enmEinfuegen))
            If typ <> clsNetzBearbeiten.enmEinfuegen.nicht_erlaubt Then kuerzel.Add(clsNetzEditorLog.EA_Typ(typ))
        Next
        Assert.DoesNotContain("?", kuerzel)
        Assert.Equal(kuerzel.Count, kuerzel.Distinct().Count())
    End Sub

End Class
