''' <summary>
''' Checks the overall short-circuit currents PruefenVerteilung derives, where -1 marks an unset
''' value. The minimum is the smallest set minimum: 900, then 1200 once the 1-pole value is -1. The
''' maximum is the largest set maximum, 2100, and ResetErgebnisse returns it to -1.
''' </summary>
Public Class PruefenVerteilungTests

    <Fact>
    Public Sub Abgeleitete_Kurzschlussstroeme()
        Dim p As New PruefenVerteilung(Nothing)
        Assert.Equal(-1.0, p.Kurzschlussstrom_min)
        Assert.Equal(-1.0, p.Kurzschlussstrom_max)
        p.Kurzschlussstrom_1pol_min = 900
        p.Kurzschlussstrom_2pol_min = 1200
        p.Kurzschlussstrom_1pol_max = 1500
        p.Kurzschlussstrom_3pol_max = 2100
        Assert.Equal(900.0, p.Kurzschlussstrom_min)
        Assert.Equal(2100.0, p.Kurzschlussstrom_max)
        p.Kurzschlussstrom_1pol_min = -1
        Assert.Equal(1200.0, p.Kurzschlussstrom_min)
        p.ResetErgebnisse()
        Assert.Equal(-1.0, p.Kurzschlussstrom_max)
        Assert.False(p.SpannungsfallValid)
    End Sub

End Class
