Imports Schutz.clsSchutzkennlinie

Public Class KennlinieTests

    ''' <summary>
    ''' Reads the arguments as pairs of current and time, so an odd count throws on It(i + 1).
    ''' </summary>
    Private Shared Function Punkte(ParamArray It() As Double) As List(Of stcStuetzpunkt)
        Dim Liste As New List(Of stcStuetzpunkt)
        For i As Integer = 0 To It.Length - 1 Step 2
            Liste.Add(New stcStuetzpunkt With {.I = It(i), .t = It(i + 1)})
        Next
        Return Liste
    End Function

    ''' <summary>
    ''' The first list is the minimum curve and the second the maximum curve; each has four points
    ''' where time falls as current rises, and the maximum curve lies at higher currents.
    ''' </summary>
    Private ReadOnly _Kennlinie As New clsSchutzkennlinie(Punkte(10, 100, 20, 10, 50, 1, 100, 0.1),
                                                        Punkte(15, 100, 30, 10, 80, 1, 150, 0.1))

    <Fact>
    Public Sub Ausloesezeit_innerhalb_oberhalb_und_unterhalb_der_Kennlinie()
        Dim Art As enmAbschaltzeit
        ' 30 is a point of the maximum curve with time 10, so the result is exact; likewise 50 on
        ' the minimum curve gives 1.
        Assert.Equal(10.0, _Kennlinie.t_max(30, Art), 6)
        Assert.Equal(enmAbschaltzeit.Kennlinie, Art)
        Assert.Equal(1.0, _Kennlinie.t_min(50, Art), 6)
        ' 50 lies between the maximum curve's points 30 and 80, so the interpolated time falls
        ' between their times 10 and 1.
        Dim t As Double = _Kennlinie.t_max(50, Art)
        Assert.InRange(t, 1.0, 10.0)

        ' 1000 is above the last point 150, so the last time 0.1 is returned; both kind asserts
        ' pass only if sofort and Oberhalb are the same enum value.
        Assert.Equal(0.1, _Kennlinie.t_max(1000, Art), 6)
        Assert.Equal(enmAbschaltzeit.sofort, Art)
        Assert.Equal(enmAbschaltzeit.Oberhalb, Art)
        ' 5 is below the first point 10, so the first time 100 is returned; unendlich and
        ' Unterhalb must likewise share a value.
        Assert.Equal(100.0, _Kennlinie.t_min(5, Art), 6)
        Assert.Equal(enmAbschaltzeit.unendlich, Art)
        Assert.Equal(enmAbschaltzeit.Unterhalb, Art)
        Assert.Null(_Kennlinie.LastException)
    End Sub

    <Fact>
    Public Sub Ausloesestrom_und_Kurvenpunkte()
        Dim Art As enmAusloesestrom
        ' The inverse lookups: time 10 on the minimum curve is at current 20, and time 1 on the
        ' maximum curve is at current 80.
        Assert.Equal(20.0, _Kennlinie.Ip_min(10, Art), 6)
        Assert.Equal(enmAusloesestrom.Kennlinie, Art)
        Assert.Equal(80.0, _Kennlinie.Ip_max(1, Art), 6)

        Dim x() As Double = Nothing, y() As Double = Nothing
        ' Kurve_min returns the last index, 60, so each array holds 61 points, running from the
        ' first current 10 to the last 100.
        Assert.Equal(60, _Kennlinie.Kurve_min(x, y))
        Assert.Equal(10.0, x(0), 9)
        Assert.Equal(100.0, x(60), 9)
        Assert.Equal(0.1, y(60), 6)
        Assert.Equal(60, _Kennlinie.Kurve_max(x, y))
        Assert.Equal(150.0, x(60), 9)
    End Sub

    <Fact>
    Public Sub Kennlinie_ohne_Punkte_meldet_Fehler()
        ' With no points, the curve reports -1 and NaN and keeps the error in LastException
        ' instead of throwing.
        Dim Leer As New clsSchutzkennlinie(New List(Of stcStuetzpunkt), New List(Of stcStuetzpunkt))
        Dim x() As Double = Nothing, y() As Double = Nothing
        Assert.Equal(-1, Leer.Kurve_min(x, y))
        Assert.True(Double.IsNaN(Leer.t_max(10, Nothing)))
        Assert.NotNull(Leer.LastException)
    End Sub

    <Fact>
    Public Sub Kennlinien_mit_zwei_oder_drei_Punkten()
        ' 20 lies between 15 and 30 on the three-point maximum curve, so the time must fall
        ' strictly between 100 and 10.
        Dim Drei As New clsSchutzkennlinie(Punkte(10, 100, 20, 10, 100, 0.1), Punkte(15, 100, 30, 10, 150, 0.1))
        Assert.InRange(Drei.t_max(20, Nothing), 10.001, 99.999)
        Assert.Null(Drei.LastException)
        ' √1000 ≈ 31.6 is the log-midpoint of 10 and 100, and 10 is the log-midpoint of times 100
        ' and 1, so two points interpolate linearly on log scales.
        Dim Zwei As New clsSchutzkennlinie(Punkte(10, 100, 100, 1), Punkte(10, 100, 100, 1))
        Assert.Equal(10.0, Zwei.t_max(Math.Sqrt(1000), Nothing), 6)
    End Sub

    <Fact>
    Public Sub Lange_Abschnitte_enden()
        ' The points span many decades; the test only asks that both lookups finish within 5 s on
        ' a worker task, so a hang fails the test instead of stopping the run.
        Dim Lang As New clsSchutzkennlinie(Punkte(1, 100000.0, 1000000.0, 0.001, 10000000.0, 0.0001, 100000000.0, 0.00001),
                                           Punkte(1, 100000.0, 1000000.0, 0.001, 10000000.0, 0.0001, 100000000.0, 0.00001))
        Dim Lauf = Threading.Tasks.Task.Run(Function() Lang.t_max(47863, Nothing) + Lang.Ip_max(0.14, Nothing))
        Assert.True(Lauf.Wait(5000))
    End Sub

    <Fact>
    Public Sub Sicherung_Anzeige()
        ' German culture makes the comma the decimal separator; an empty Charakteristik drops the
        ' bracket part.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Dim s As New Sicherung With {.IBemessung = 16, .Charakteristik = "B"}
        Assert.Equal("16 A (B)", s.Anzeige)
        s.Charakteristik = ""
        s.IBemessung = 0.5
        Assert.Equal("0,5 A", s.Anzeige)
        ' Strom_und_Einheit rounds to two decimals: 123.456789 becomes "123,46 A".
        s.IBemessung = 123.456789
        Assert.Equal("123,46 A", s.Strom_und_Einheit)
    End Sub

End Class
