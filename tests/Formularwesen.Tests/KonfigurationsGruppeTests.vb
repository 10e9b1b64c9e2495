''' <summary>
''' Checks the property rules of KonfigurationsGruppe with xUnit facts, each on a fresh instance
''' built from a group name. ContentZoom is clamped and mirrored as a percentage, IsSelected reads
''' false while the group is disabled, the legend is visible only when HasLegende is set, and
''' PropertyChanged fires only on real changes.
''' </summary>
Public Class KonfigurationsGruppeTests

    <Fact>
    Public Sub Zoom_bleibt_zwischen_0_2_und_3_und_Prozent_folgt()
        Dim k As New KonfigurationsGruppe("Anlagenplan")
        k.ContentZoom = 5
        Assert.Equal(3, k.ContentZoom)
        Assert.Equal(300, k.ContentZoomPercent)
        ' 10 percent is below the lower bound, so the zoom clamps to 0.2.
        k.ContentZoomPercent = 10
        Assert.Equal(0.2, k.ContentZoom)
        k.ContentZoomPercent = 150
        Assert.Equal(1.5, k.ContentZoom)
    End Sub

    <Fact>
    Public Sub Gesperrte_Gruppe_gilt_nicht_als_ausgewaehlt()
        Dim k As New KonfigurationsGruppe("Deckblatt") With {.IsSelected = True}
        ' IsSelected is not cleared: re-enabling the group brings True back.
        k.IsEnabled = False
        Assert.False(k.IsSelected)
        k.IsEnabled = True
        Assert.True(k.IsSelected)
    End Sub

    <Fact>
    Public Sub Legende_ist_nur_sichtbar_wenn_die_Gruppe_eine_hat()
        Dim k As New KonfigurationsGruppe("Stromlaufplan")
        Assert.False(k.IsLegendeVisible)
        k.HasLegende = True
        Assert.True(k.IsLegendeVisible)
        k.IsLegendeVisible = False
        Assert.False(k.IsLegendeVisible)
    End Sub

    <Fact>
    Public Sub Nur_echte_Aenderungen_werden_gemeldet()
        Dim k As New KonfigurationsGruppe("Zweige")
        Dim gemeldet As New List(Of String)
        AddHandler k.PropertyChanged, Sub(s, e) gemeldet.Add(e.PropertyName)
        k.ContentZoom = 2
        k.ContentZoom = 2
        k.Format = Formulare.Formate.A4
        k.Format = Formulare.Formate.A3
        ' The repeated 2 and the first Format assignment report nothing, so A4 is already the
        ' current format. One zoom change reports both of its properties.
        Assert.Equal({"ContentZoom", "ContentZoomPercent", "Format"}, gemeldet)
    End Sub

End Class
