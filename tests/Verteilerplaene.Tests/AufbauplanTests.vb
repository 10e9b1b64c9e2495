''' <summary>
''' Tests VerteilerAufbauplan and VAP_Fehlereintrag, both created with Nothing. With RasterOffset
''' (20,10), the point (33,47) snaps to the nearest multiples (40,50), and with SnapToRaster off it
''' stays unchanged. Breite and Hoehe reject zero and negative values with ArgumentException, and
''' Breite keeps 800. PruefungText throws for the undefined kind 99.
''' </summary>
Public Class AufbauplanTests

    <Fact>
    Public Sub Rasterfang_setzt_auf_den_naechsten_Rasterpunkt()
        Dim vap As New VerteilerAufbauplan(Nothing) With {.RasterOffset = New Point(20, 10)}
        Assert.Equal(New Point(40, 50), vap.RasterKorrektur(New Point(33, 47)))
        vap.SnapToRaster = False
        Assert.Equal(New Point(33, 47), vap.RasterKorrektur(New Point(33, 47)))
    End Sub

    <Fact>
    Public Sub Aufbauflaeche_nimmt_nur_positive_Masse()
        Dim vap As New VerteilerAufbauplan(Nothing)
        Assert.Throws(Of ArgumentException)(Sub() vap.Breite = 0)
        Assert.Throws(Of ArgumentException)(Sub() vap.Hoehe = -5)
        Assert.Equal(800.0, vap.Breite)
    End Sub

    <Fact>
    Public Sub Pruefliste_nennt_jede_Pruefungsart()
        Assert.Equal("Anzahl PE-Klemmen", New VAP_Fehlereintrag(Nothing, VAP_Pruefungsart.PEKlemmenzahl, "").PruefungText)
        Assert.Throws(Of Exception)(Function() New VAP_Fehlereintrag(Nothing, CType(99, VAP_Pruefungsart), "").PruefungText)
    End Sub

End Class
