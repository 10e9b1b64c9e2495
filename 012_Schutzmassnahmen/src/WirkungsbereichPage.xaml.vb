' A WPF page plots the body-current effect zones as four filled areas on a diagram of current
' against disconnection time, and marks the current fault's current and disconnection time with a
' blinking point. Refresh runs when the page gains focus or the diagram is resized. It draws a red
' line at Tmin_max, rescales the axes, rebuilds the zones, places the point and then draws.
' clsAuswertung computes the shortest disconnection time across the protective devices and the
' resulting zone. The page reads that result from clsMain.Auswertung together with
' clsMain.ESB.I_K, so the evaluation has to run before the page shows a point.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports InstromKernel
Imports SyviNor
Imports KFI
Imports WPFControls
Imports Schutz

Partial Public Class WirkungsbereichPage
    ''' <summary>
    ''' Set only by InitResource. The Loaded handler reads it, so InitResource must be called before
    ''' the page loads.
    ''' </summary>
    Private Resourcen As clsResourcen
    ''' <summary>
    ''' Number of log-spaced steps along the zone 3/4 boundary curve; the loop yields
    ''' AnzahlPolyPunkte + 1 points, 121 with this value.
    ''' </summary>
    Private AnzahlPolyPunkte As Integer = 120
    ''' <summary>
    ''' The disconnection point; the Diagramm draws it as one of its own children.
    ''' </summary>
    Private Abschaltpunkt As New Ellipse With {.Width = 14, .Height = 14, .Fill = Brushes.Black}

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' The point is added once, here, and is then only moved and animated; Refresh never
        ' re-adds it.
        Diagramm.AddChildAfter(Abschaltpunkt)
    End Sub

    ''' <summary>
    ''' The legend boxes get the same brushes as the zone areas, so each text's colour matches its
    ''' area in the diagram.
    ''' </summary>
    Public Sub InitResource(Resourcen As clsResourcen)
        Me.Resourcen = Resourcen
        Title = Resourcen.Text("Wirkungsbereich")
        txtWirkung1.Background = clsWirkungsbereich.Bereich1_Brush
        txtWirkung2.Background = clsWirkungsbereich.Bereich2_Brush
        txtWirkung3.Background = clsWirkungsbereich.Bereich3_Brush
        txtWirkung4.Background = clsWirkungsbereich.Bereich4_Brush
        txtWirkung1.Text = Resourcen.Text("Meist keine Einwirkung.")
        txtWirkung2.Text = Resourcen.Text("Belvoto1_Meist keine schädlichen physio")
        txtWirkung3.Text = Resourcen.Text("Belvoto1_Physiologische Wirkungen. Meis")
        txtWirkung4.Text = Resourcen.Text("Belvoto1_Verstärkte physiologische Wirk")
        ToolTipService.SetToolTip(ReturnButton, Resourcen.Text("Tooltip_Fenster_Schliessen"))
    End Sub

#Region "Bereiche zeichnen"
    Private Function Bereich(BereichNr As Integer, FillBrush As Brush) As Path
        Dim polyline As New PolyLineSegment
        polyline.Points = BereichPoints(BereichNr)

        Dim figur As New PathFigure
        ' Starting at the last point means the polyline's final segment returns to the start,
        ' which closes the outline without setting IsClosed.
        figur.StartPoint = polyline.Points(polyline.Points.Count - 1)
        figur.Segments.Add(polyline)

        Dim geometrie As New PathGeometry()
        geometrie.Figures.Add(figur)

        Dim pfad As New Path()
        pfad.Data = geometrie
        pfad.Fill = FillBrush

        Return pfad
    End Function

    ''' <summary>
    ''' Returns pixel coordinates for a zone outline, converted from physical values by
    ''' Phys_to_x/Phys_to_y; every zone spans times from 0.01 to 10. Zone 1 is a rectangle and zone
    ''' 2 a pentagon. Zones 3 and 4 share the sampled boundary curve and differ only in how they
    ''' close.
    ''' </summary>
    Private Function BereichPoints(BereichNr As Integer) As PointCollection
        Dim pc As New PointCollection
        With Diagramm
            Select Case BereichNr
                Case 1
                    pc.Add(New Point(.Phys_to_x(0.0001), .Phys_to_y(0.01)))
                    pc.Add(New Point(.Phys_to_x(0.0005), .Phys_to_y(0.01)))
                    pc.Add(New Point(.Phys_to_x(0.0005), .Phys_to_y(10.0)))
                    pc.Add(New Point(.Phys_to_x(0.0001), .Phys_to_y(10.0)))
                Case 2
                    pc.Add(New Point(.Phys_to_x(0.0005), .Phys_to_y(0.01)))
                    pc.Add(New Point(.Phys_to_x(0.2), .Phys_to_y(0.01)))
                    pc.Add(New Point(.Phys_to_x(0.01), .Phys_to_y(2.0)))
                    pc.Add(New Point(.Phys_to_x(0.01), .Phys_to_y(10.0)))
                    pc.Add(New Point(.Phys_to_x(0.0005), .Phys_to_y(10.0)))
                Case Else
                    Dim bxk1, xk, tk As Double
                    ' Step in decades: (1 - (-2)) / 120 = 0.025. So i = 0 gives tk = 0.01, i = 60
                    ' gives tk = 10^-0.5 ≈ 0.316, and i = 120 gives tk = 10.
                    Dim schrittweite As Double = (Math.Log10(10) - Math.Log10(0.01)) / AnzahlPolyPunkte

                    For i As Integer = 0 To AnzahlPolyPunkte
                        tk = 10 ^ (Math.Log10(0.01) + i * schrittweite)
                        ' Only xk, the boundary current for time tk, is used; bxk1 receives a
                        ' value that is ignored.
                        clsWirkungsbereich.GetI_Bereich(3, tk, bxk1, xk)
                        pc.Add(New Point(.Phys_to_x(xk), .Phys_to_y(tk)))
                    Next
                    ' Zone 3 closes back along zone 2's right edge in reverse order, so the two
                    ' areas meet without a gap. Zone 4 instead closes to the right at a current of
                    ' 5.
                    If BereichNr = 3 Then
                        pc.Add(New Point(.Phys_to_x(0.01), .Phys_to_y(10.0)))
                        pc.Add(New Point(.Phys_to_x(0.01), .Phys_to_y(2.0)))
                        pc.Add(New Point(.Phys_to_x(0.2), .Phys_to_y(0.01)))
                    Else
                        pc.Add(New Point(.Phys_to_x(5.0), .Phys_to_y(10.0)))
                        pc.Add(New Point(.Phys_to_x(5.0), .Phys_to_y(0.01)))
                    End If
            End Select
        End With

        Return pc
    End Function

    Private Sub ZeichneBereiche()
        ' The areas are rebuilt for the current scale, so the previous ones are dropped first.
        Diagramm.ClearChildsBefore()
        Diagramm.AddChildBefore(Bereich(1, clsWirkungsbereich.Bereich1_Brush))
        Diagramm.AddChildBefore(Bereich(2, clsWirkungsbereich.Bereich2_Brush))
        Diagramm.AddChildBefore(Bereich(3, clsWirkungsbereich.Bereich3_Brush))
        Diagramm.AddChildBefore(Bereich(4, clsWirkungsbereich.Bereich4_Brush))
    End Sub

    ''' <summary>
    ''' Shows the point only when an evaluation result exists (not Init) and I_K is a positive
    ''' number; otherwise the crosshair is cleared and the point hidden.
    ''' </summary>
    Private Sub AbschaltpunktSetzen()
        With clsMain.Auswertung
            If (.Abschaltzeit_Ta <> clsSchutzkennlinie.enmAbschaltzeit.Init) AndAlso
               (Not Double.IsNaN(clsMain.ESB.I_K)) AndAlso
               (clsMain.ESB.I_K > 0) Then

                Dim x, y As Double
                Dim Ta As Double = .Ta
                ' A negative Ta means no disconnection, so the point is drawn at the top of the
                ' time axis.
                If .Ta < 0 Then Ta = Diagramm.Phys_y_max_ist
                ' I_K is clamped into the visible x range; a value below Phys_x_min_ist is pinned
                ' to the left edge. It is then formatted with FormatSignifikant and parsed back by
                ' CDbl, so the crosshair holds the formatted value.
                Diagramm.Fadenkreuz_Phys_x = CDbl(clsTools.FormatSignifikant(Math.Min(Math.Max(clsMain.ESB.I_K, Diagramm.Phys_x_min_ist), Diagramm.Phys_x_max_ist), 3, 1.0E-20))
                Diagramm.Fadenkreuz_Phys_y = CDbl(clsTools.FormatSignifikant(Math.Min(Math.Max(Ta, Diagramm.Phys_y_min_ist), Diagramm.Phys_y_max_ist), 3, 1.0E-20))
                x = Diagramm.Phys_to_x(Diagramm.Fadenkreuz_Phys_x)
                y = Diagramm.Phys_to_y(Diagramm.Fadenkreuz_Phys_y)
                ' Canvas offsets are shifted by half the 14-pixel size so the ellipse is centred
                ' on the point.
                Abschaltpunkt.SetValue(Canvas.LeftProperty, x - Abschaltpunkt.Width / 2)
                Abschaltpunkt.SetValue(Canvas.TopProperty, y - Abschaltpunkt.Height / 2)
                StoryboardPunktAnimationBegin()
            Else
                Diagramm.Fadenkreuz_Phys_x = Nothing
                Diagramm.Fadenkreuz_Phys_y = Nothing
                ' The base opacity stays 0 and only the running animation makes the point visible.
                ' Once the storyboard is stopped, FillBehavior.Stop drops the animated value and
                ' the point disappears.
                Abschaltpunkt.Opacity = 0
                StoryboardPunktAnimationStop()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Created on first use and reused afterwards; its single child animation is replaced on each
    ''' restart.
    ''' </summary>
    Private sbPunkt As Storyboard

    Private Sub StoryboardPunktAnimationStop()
        If sbPunkt IsNot Nothing Then
            sbPunkt.Stop()
            sbPunkt.Children.Clear()
        End If
    End Sub

    Private Sub StoryboardPunktAnimationBegin()
        ' Refresh runs on every focus change and resize. Checking for an active clock keeps those
        ' calls from restarting the blink in mid-cycle.
        If sbPunkt Is Nothing OrElse sbPunkt.GetCurrentState <> ClockState.Active Then
            Dim da As New DoubleAnimation
            da.From = 0
            da.To = 1
            da.FillBehavior = FillBehavior.Stop
            da.RepeatBehavior = RepeatBehavior.Forever
            ' A DoubleAnimation's automatic duration is one second, so with SpeedRatio 2 each fade
            ' from 0 to 1 takes half a second and repeats forever.
            da.SpeedRatio = 2
            Storyboard.SetTarget(da, Abschaltpunkt)
            Storyboard.SetTargetProperty(da, New PropertyPath("Opacity"))
            If sbPunkt Is Nothing Then
                sbPunkt = New Storyboard
            Else
                sbPunkt.Stop()
                sbPunkt.Children.Clear()
            End If
            sbPunkt.Children.Add(da)
            sbPunkt.Begin()
        End If
    End Sub

#End Region 'Bereiche zeichnen

    Private Sub Me_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
        Refresh()
    End Sub

    Private Sub Diagramm_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Diagramm.SizeChanged
        Refresh()
    End Sub

    ''' <summary>
    ''' The zones and the point are converted to pixels with Phys_to_x/Phys_to_y, so they follow the
    ''' axis scaling; Zeichnen runs last once all children are in place.
    ''' </summary>
    Private Sub Refresh()
        Diagramm.HLinieZeichnen(New SolidColorBrush(Colors.Red), 2, clsMain.Auswertung.Tmin_max, "{0}", False, Nothing, 5, 0)
        Diagramm.AchsenSkalieren(Double.MaxValue, Double.MinValue, Double.MaxValue, Double.MinValue)
        ZeichneBereiche()
        AbschaltpunktSetzen()
        Diagramm.Zeichnen()
    End Sub

    Private Sub WirkungsbereichPage_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Diagramm.TitelX = Resourcen.Text("Strom")
        Diagramm.TitelY = Resourcen.Text("Abschaltzeit")
        ' GotFocus is a bubbling routed event, so focusing the button raises Me_GotFocus and
        ' triggers the first Refresh.
        ReturnButton.Focus()
    End Sub

    Private Sub ReturnButton_Click(sender As Object, e As RoutedEventArgs) Handles ReturnButton.Click
        MainWindow.GetInstance.ChangePage(clsMain.NetzBildPage)
    End Sub

    Private Sub Diagramm_TargetUpdated(sender As Object, e As DataTransferEventArgs) Handles Diagramm.TargetUpdated

    End Sub

End Class

Public Class clsAuswertung
    Public Property KoerperstromBereich As Integer
    Public Property Ta As Double
    Public Property Abschaltzeit_Ta As clsSchutzkennlinie.enmAbschaltzeit
    Public Property AusloesenderSchutzorgan As String
    ''' <summary>
    ''' Returns NaN when neither FehlerA nor FehlerB is set, IN13a's value when only A is set,
    ''' IN13b's value when only B is set, and the smaller of the two when both are set (for example
    ''' 0.4 and 0.2 give 0.2).
    ''' </summary>
    Public ReadOnly Property Tmin_max As Double
        Get
            Dim Tmin As Double = Double.NaN

            If ESB_Base.FehlerA Then
                Tmin = clsMain.Eingabedaten.IN13a.Tmin_max
            End If
            If ESB_Base.FehlerB Then
                If Double.IsNaN(Tmin) Then
                    Tmin = clsMain.Eingabedaten.IN13b.Tmin_max
                Else
                    Tmin = Math.Min(CDbl(clsMain.Eingabedaten.IN13b.Tmin_max), Tmin)
                End If
            End If
            Return Tmin
        End Get
    End Property

    ''' <summary>
    ''' BestimmeAusschaltzeit must run first because GetBereich uses the Ta it sets. The animation
    ''' step is written to clsMain.Eingabedaten.Koerperkontakt, not to the passed Eingabedaten.
    ''' </summary>
    Public Sub Auswertung(Eingabedaten As clsEingabedaten, ESB As clsESB)
        BestimmeAusschaltzeit(Eingabedaten, ESB)
        With clsMain.Eingabedaten.Koerperkontakt
            ' Without a body current, the lowest zone is assumed and the animation step is -1.
            If Double.IsNaN(ESB.I_K) Then
                KoerperstromBereich = ESB_Base.enmKoerperstrombereich.Koerperstrombereich_01
                .AnimationsStufe = -1
            Else
                KoerperstromBereich = KFI.clsWirkungsbereich.GetBereich(Eingabedaten.Animation.StromSchwelle, ESB.I_K, Ta)
                Select Case KoerperstromBereich
                    Case ESB_Base.enmKoerperstrombereich.Koerperstrombereich_01
                        .AnimationsStufe = -1
                    Case ESB_Base.enmKoerperstrombereich.Koerperstrombereich_1
                        ' Zone 1 maps to step 0 and zone 2 to step 2; no zone produces step 1.
                        .AnimationsStufe = 0
                    Case ESB_Base.enmKoerperstrombereich.Koerperstrombereich_2
                        .AnimationsStufe = 2
                    Case ESB_Base.enmKoerperstrombereich.Koerperstrombereich_3
                        .AnimationsStufe = 3
                    Case ESB_Base.enmKoerperstrombereich.Koerperstrombereich_4
                        .AnimationsStufe = 4
                End Select
            End If
        End With
    End Sub


    ''' <summary>
    ''' Takes the candidate only if its time is computable and either no time is held yet or it is
    ''' strictly shorter; a negative time (no disconnection) never replaces a held one, and any
    ''' real time replaces a held negative one. With equal times the earlier caller keeps it, so
    ''' the order is I8, FI, I13a, I13b. Returns True so the caller can record the tripping device.
    ''' </summary>
    Private Function VergleicheAbschaltzeiten(ByRef Ta As Double, ByRef Abschaltzeit As clsSchutzkennlinie.enmAbschaltzeit,
                                              ByVal TaV As Double, ByRef AbschaltzeitV As clsSchutzkennlinie.enmAbschaltzeit) As Boolean
        If (AbschaltzeitV <> clsSchutzkennlinie.enmAbschaltzeit.KeinBerechenbarerStrom) Then
            ' The first computable candidate is taken as it is, even with a negative time, because
            ' Ta then holds only the -1 starting value.
            If Abschaltzeit = clsSchutzkennlinie.enmAbschaltzeit.KeinBerechenbarerStrom Then '...aber Ta kann erster Wert und somit minimal sein
                Ta = TaV
                Abschaltzeit = AbschaltzeitV
                Return True
            ElseIf TaV >= 0 AndAlso (Ta < 0 OrElse TaV < Ta) Then
                Ta = TaV
                Abschaltzeit = AbschaltzeitV
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Ergebnis in Sekunden
    ''' </summary>
    ''' <returns>Negativ, falls KEINE Ausschaltung erfolgt</returns>
    Private Sub BestimmeAusschaltzeit(Eingabedaten As clsEingabedaten, ESB As clsESB)
        ' Without a fault current there is nothing to evaluate; the Init state makes the page hide
        ' the point.
        If Double.IsNaN(ESB.I_F) Then
            Ta = Double.NaN
            Abschaltzeit_Ta = clsSchutzkennlinie.enmAbschaltzeit.Init
            AusloesenderSchutzorgan = ""
        Else
            ' With the KeinBerechenbarerStrom state and -1, the first computable device result
            ' always wins the comparison below.
            Ta = -1
            Abschaltzeit_Ta = clsSchutzkennlinie.enmAbschaltzeit.KeinBerechenbarerStrom '...eine negative Ta wird nicht ausgewertet und bleibt somit bestehen
            Dim Abschaltzeit As clsSchutzkennlinie.enmAbschaltzeit
            Dim TaI8 As Double = Eingabedaten.IN8.Ausschaltzeit(ESB.I_F, Abschaltzeit)
            If VergleicheAbschaltzeiten(Ta, Abschaltzeit_Ta, TaI8, Abschaltzeit) Then AusloesenderSchutzorgan = "I8"
            Dim AbschaltzeitFI As KFI.clsFIBase.enmFIAbschaltzeit
            ' Example: I8 gives 0.3 and FI gives 0.03, so FI takes over and becomes the recorded
            ' device. An I13a time of exactly 0.03 would then leave FI in place.
            Dim TaFI As Double = Eingabedaten.FI.Ausschaltzeit(ESB.I_F, AbschaltzeitFI)
            ' enmFIAbschaltzeit numbers its states as enmAbschaltzeit does (unbekannt to sofort).
            If VergleicheAbschaltzeiten(Ta, Abschaltzeit_Ta, TaFI, CType(AbschaltzeitFI, clsSchutzkennlinie.enmAbschaltzeit)) Then AusloesenderSchutzorgan = "FI"
            Dim AbschaltzeitIN13 As clsSchutzkennlinie.enmAbschaltzeit
            ' The I13 devices take part only when their fault resistance is present; otherwise Ta
            ' and the recorded device come from I8 and FI alone.
            If Eingabedaten.R_Fa.Vorhanden Then
                Dim TaIN13a As Double = Eingabedaten.IN13a.Ausschaltzeit(ESB.I_F, AbschaltzeitIN13)
                If VergleicheAbschaltzeiten(Ta, Abschaltzeit_Ta, TaIN13a, AbschaltzeitIN13) Then AusloesenderSchutzorgan = "I13a"
            End If
            If Eingabedaten.R_Fb.Vorhanden Then
                Dim TaIN13b As Double = Eingabedaten.IN13b.Ausschaltzeit(ESB.I_F, AbschaltzeitIN13)
                If VergleicheAbschaltzeiten(Ta, Abschaltzeit_Ta, TaIN13b, AbschaltzeitIN13) Then AusloesenderSchutzorgan = "I13b"
            End If
        End If
    End Sub

End Class
