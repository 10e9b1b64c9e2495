' Draws an arc-shaped meter on LayoutRoot: coloured value bands, the axis arc, a straight baseline
' between the arc ends, a title, ticks with number labels, and a Zeiger pointer with a round hub.
' Every setter, AddMessbereich and the Loaded handler call update. update measures the MaxValue
' label to size the arc, clears all children, then redraws in a fixed order so later parts lie on
' top. convertValue2Angle maps values linearly onto angles between AngleMin and AngleMax. getPoint
' turns an angle and a radius into a screen point around the shared center _ptCenter, with angles
' in radians counted counterclockwise from the right.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports SyviNor
Imports WPFKernel

Partial Public Class MesswertAnzeigeBogen
    Private _strokeAchse As New SolidColorBrush(Colors.DarkGray)
    Private _thicknessAchse As Double = 3
    Private _fontSizeTitle As Double = 16
    Private _fontSizeMarker As Double = 12
    Private _bereiche As New List(Of Messbereich)
    ''' <summary>
    ''' update recomputes _ptCenter and _radiusAchse on each redraw, and every draw method reads
    ''' them, so the draw methods only give correct results after update has set them.
    ''' </summary>
    Private _ptCenter As Point 'Das Drehzentrum des Drehschaltermessers
    Private _radiusAchse As Double 'Der Radius der Achse des Drehschaltermessers
    ''' <summary>
    ''' The defaults π and 0 put the minimum on the left and the maximum on the right, so the scale
    ''' runs over the upper half circle.
    ''' </summary>
    Private _angleMin_rad As Double = Math.PI 'der Winkel für das Minimum des Messbereichs
    Private _angleMax_rad As Double = 0 'der Winkel für das Maximum des Messbereichs
    Private _strTitle As String = "" 'Der Titel der oben rechts aufgedruckt wird
    Private _valMin As Double = 0 'Das minimale Messbereichsende
    Private _valMax As Double = 50 'Das maximale Messbereichsende
    Private _valCur As Double = 0 'Der aktuelle Messwert
    ''' <summary>
    ''' The same Zeiger instance is kept for the control's lifetime, and update adds its canvas
    ''' again after clearing LayoutRoot.
    ''' </summary>
    Private _zeigerCur As New Zeiger 'Der Zeiger beim Drehschaltermesser
    ''' <summary>
    ''' Step sizes in value units for large ticks, small ticks and number labels. With the defaults
    ''' and a range of 0 to 50 this gives 6 large ticks, 26 small ticks and labels 0, 10, …, 50.
    ''' </summary>
    Private _intervalLarge As Double = 10
    Private _intervalSmall As Double = 2
    Private _intervalNumber As Double = 10

    ''' <summary>
    ''' Extra horizontal room in pixels, reserved beside the arc for labels; update adds it to the
    ''' measured label width. It is registered without a change callback, so setting it does not
    ''' redraw until another change calls update.
    ''' </summary>
    Public Shared ReadOnly ExtraTextSpaceProperty As DependencyProperty = DependencyProperty.Register("ExtraTextSpace", GetType(Double), GetType(MesswertAnzeigeBogen), New PropertyMetadata(0.0))

    Public Property AngleMin() As Double
        Get
            Return _angleMin_rad
        End Get
        Set(ByVal value As Double)
            ' Stores the result of clsMathe.WinkelKontrolle rather than the raw radians passed in.
            _angleMin_rad = clsMathe.WinkelKontrolle(value)
            update()
        End Set
    End Property
    Public Property AngleMax() As Double
        Get
            Return _angleMax_rad
        End Get
        Set(ByVal value As Double)
            _angleMax_rad = clsMathe.WinkelKontrolle(value)
            update()
        End Set
    End Property
    Public Property Messbereiche() As List(Of Messbereich)
        Get
            Return _bereiche
        End Get
        Set(ByVal value As List(Of Messbereich))
            ' Keeps the caller's list object itself, so later edits to that list show only at the
            ' next update.
            _bereiche = value
            update()
        End Set
    End Property
    ''' <summary>
    ''' Die Farbe der Ausrichtung und des Randes der äußeren Skala
    ''' </summary>
    Public Property StrokeAchse() As SolidColorBrush
        Get
            Return _strokeAchse
        End Get
        Set(ByVal value As SolidColorBrush)
            _strokeAchse = value
            update()
        End Set
    End Property
    Public Property StrokeThicknessAchse() As Double
        Get
            Return _thicknessAchse
        End Get
        Set(ByVal value As Double)
            _thicknessAchse = value
            update()
        End Set
    End Property
    ''' <summary>
    ''' Die Farbe des Zeigers
    ''' </summary>
    Public Property StrokeZeiger() As SolidColorBrush
        Get
            Return _zeigerCur.Stroke
        End Get
        Set(ByVal value As SolidColorBrush)
            ' Zeiger's Stroke setter redraws the pointer's own canvas; the following update then
            ' rebuilds the gauge around it.
            _zeigerCur.Stroke = value
            update()
        End Set
    End Property
    ''' <summary>
    ''' Die Breite des Zeigers
    ''' </summary>
    Public Property StrokeThicknessZeiger() As Double
        Get
            Return _zeigerCur.StrokeThickness
        End Get
        Set(ByVal value As Double)
            _zeigerCur.StrokeThickness = value
            update()
        End Set
    End Property

    ''' <summary>
    ''' The drawing assumes MinValue &lt; MaxValue. With the reverse, the clamp in
    ''' convertValue2Angle pins every value to MinValue, and the positive-step loops in drawMarkers
    ''' do not run.
    ''' </summary>
    Public Property MinValue() As Double
        Get
            Return _valMin
        End Get
        Set(ByVal value As Double)
            _valMin = value
            update()
        End Set
    End Property
    Public Property MaxValue() As Double
        Get
            Return _valMax
        End Get
        Set(ByVal value As Double)
            _valMax = value
            update()
        End Set
    End Property
    ''' <summary>
    ''' Values outside MinValue..MaxValue are stored unchanged; only the drawn pointer is clamped to
    ''' the scale ends by convertValue2Angle.
    ''' </summary>
    Public Property Value() As Double
        Get
            Return _valCur
        End Get
        Set(ByVal value As Double)
            _valCur = value
            update()
        End Set
    End Property
    Public Property Title() As String
        Get
            Return _strTitle
        End Get
        Set(ByVal value As String)
            _strTitle = value
            update()
        End Set
    End Property
    Public Property FontSizeTitle() As Double
        Get
            Return _fontSizeTitle
        End Get
        Set(ByVal value As Double)
            _fontSizeTitle = value
            update()
        End Set
    End Property

    Public Property FontSizeMarker() As Double
        Get
            Return _fontSizeMarker
        End Get
        Set(ByVal value As Double)
            _fontSizeMarker = value
            update()
        End Set
    End Property
    Public Property IntervalLarge() As Double
        Get
            Return _intervalLarge
        End Get
        Set(ByVal value As Double)
            _intervalLarge = value
            update()
        End Set
    End Property
    Public Property IntervalSmall() As Double
        Get
            Return _intervalSmall
        End Get
        Set(ByVal value As Double)
            _intervalSmall = value
            update()
        End Set
    End Property
    Public Property IntervalNumber() As Double
        Get
            Return _intervalNumber
        End Get
        Set(ByVal value As Double)
            _intervalNumber = value
            update()
        End Set
    End Property

    ''' <summary>
    ''' True when the scale runs from a larger to a smaller angle, which is clockwise on screen; the
    ''' defaults π to 0 give True. drawBogen uses the same comparison to choose its sweep direction.
    ''' </summary>
    Public ReadOnly Property IsImUhrzeigersinn() As Boolean
        Get
            Dim isIUS As Boolean = False
            If _angleMax_rad < _angleMin_rad Then
                isIUS = True
            End If
            Return isIUS
        End Get
    End Property

    Public Property ExtraTextSpace() As Double
        Get
            Return CDbl(GetValue(ExtraTextSpaceProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(ExtraTextSpaceProperty, value)
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' These go through the pointer's setters. The gauge's update calls exit early here because
        ' ActualWidth is still 0 before layout.
        StrokeZeiger = New SolidColorBrush(Colors.Black)
        StrokeThicknessZeiger = 3
    End Sub
    Private Sub LayoutRoot_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles LayoutRoot.Loaded
        ' The first real drawing happens here, once LayoutRoot is loaded and the control has a
        ' size.
        update()
    End Sub
    Public Sub ClearMessbereiche()
        ' Does not call update, so removed bands stay drawn until the next redraw.
        _bereiche.Clear()
    End Sub
    Public Sub AddMessbereich(ByVal bereich As Messbereich)
        _bereiche.Add(bereich)
        update()
    End Sub
    Private Sub update()
        ' Every setter ends here, so each change clears and rebuilds all children. Until the
        ' control has a size, and while MaxValue equals MinValue, nothing is redrawn.
        If (Me.ActualWidth <= 0 Or Me.ActualHeight <= 0 Or MaxValue = MinValue) Then Exit Sub

        ' Only the MaxValue label is measured. Its width × 1.2 plus ExtraTextSpace is kept free on
        ' each side, and its height is kept below the center for the end labels.
        Dim tbMax As TextBlock = createMarkerTextBlock(MaxValue)
        Dim txtX As Double = clsDrawing.TextActualWidth(tbMax) * 1.2 + ExtraTextSpace
        Dim txtY As Double = clsDrawing.TextActualHeight(tbMax)
        _ptCenter = New Point(Me.ActualWidth / 2, Me.ActualHeight - txtY / 2)
        ' Example: a 200×120 control with a 20×16 label and no extra space gives txtX = 24 and
        ' txtY = 16. The center is then (100, 112) and the radius is min(100 − 24, 120 − 8 − 16) =
        ' 76. The clamp at 0 keeps a tiny control from getting a negative radius.
        _radiusAchse = Math.Max(0, Math.Min(Me.ActualWidth / 2 - txtX, Me.ActualHeight - txtY / 2 - txtY))

        _zeigerCur.Anchor = _ptCenter
        ' The pointer stops 2 px short of the axis.
        _zeigerCur.Length = _radiusAchse - 2
        ' Clearing also detaches the pointer canvas, so drawZeiger can add it again. The order
        ' below puts the bands under the axis and the pointer above everything else.
        LayoutRoot.Children.Clear()
        drawMessbereiche()
        'Die Achse des Drehschaltermesers
        drawBogen(_angleMin_rad, _angleMax_rad, _radiusAchse, StrokeAchse, StrokeThicknessAchse)
        'Die Basislinie für den Titel und der Marker
        drawBasislinie()
        'Der Titel oben rechts
        drawTitle()
        'Die Beschriftung der Skala
        drawMarkers()
        'Der Zeiger
        drawZeiger()
    End Sub
    ''' <summary>
    ''' Die Farbigen Messbereiche werden vorgerechnet und gezeichnet
    ''' </summary>
    Public Sub drawMessbereiche()
        ' Bands are 20% of the radius thick and centered at radius − thickness/2, so their outer
        ' edge meets the axis. With radius 76 a band covers 60.8 to 76.
        Dim thickness As Double = _radiusAchse * 0.2
        ' Band ends pass through convertValue2Angle, so a band reaching past the scale is cut off
        ' at the end angle. This public method adds children without clearing; only update clears
        ' first.
        For Each bereich As Messbereich In _bereiche
            Dim angleStart As Double = convertValue2Angle(bereich.Minimum)
            Dim angleEnd As Double = convertValue2Angle(bereich.Maximum)
            drawBogen(angleStart, angleEnd, _radiusAchse - thickness / 2, bereich.Color, thickness)
        Next

    End Sub
    ''' <summary>
    ''' Ein Bogen wird aus Kreisstücken heraus gezeichnet. Der Winkel ist im Bogenmaß angegeben.
    ''' </summary>
    ''' <param name="angleStart">Der Startwinkel im Bogenmaß</param>
    ''' <param name="angleEnd">Der Endwinkel im Bogenmaß</param>
    ''' <param name="radius">Der Radius des Bogens</param>
    ''' <param name="stroke">Der Color des Bogens</param>
    ''' <param name="thickness">Die dicke des Bogens</param>
    Private Sub drawBogen(ByVal angleStart As Double, ByVal angleEnd As Double, ByVal radius As Double, ByVal stroke As Brush, ByVal thickness As Double)
        Dim pathBereich As New Path
        pathBereich.Stroke = stroke
        pathBereich.StrokeThickness = thickness
        Dim pGeo As New PathGeometry
        Dim pFig As New PathFigure
        pGeo.Figures.Add(pFig)
        pathBereich.Data = pGeo

        pFig.StartPoint = getPoint(angleStart, radius)
        Dim arSeg As New ArcSegment
        arSeg.Size = New Size(radius, radius)
        arSeg.Point = getPoint(angleEnd, radius)
        ' getPoint flips y, so a decreasing angle moves clockwise on screen; a start larger than
        ' the end therefore sweeps Clockwise. The default axis from π to 0 thus runs over the top.
        If angleStart > angleEnd Then
            arSeg.SweepDirection = SweepDirection.Clockwise
        Else
            arSeg.SweepDirection = SweepDirection.Counterclockwise
        End If

        ' The segment takes the shorter of the two arcs between its end points, at most half a
        ' circle.
        arSeg.IsLargeArc = False
        arSeg.RotationAngle = 0
        pFig.Segments.Add(arSeg)
        LayoutRoot.Children.Add(pathBereich)
    End Sub

    Private Sub drawBasislinie()
        ' The baseline sits on the outer edge of the axis stroke. For the default ends π and 0, it
        ' is the horizontal diameter closing the half circle.
        Dim radius As Double = _radiusAchse + _thicknessAchse / 2
        drawLine(getPoint(_angleMin_rad, radius), getPoint(_angleMax_rad, radius), StrokeAchse, StrokeThicknessAchse)
    End Sub
    Private Sub drawTitle()
        If (String.IsNullOrWhiteSpace(Title)) Then Exit Sub

        Dim tb As New TextBlock
        tb.HorizontalAlignment = HorizontalAlignment.Left
        tb.VerticalAlignment = VerticalAlignment.Top
        tb.TextAlignment = TextAlignment.Center
        tb.Text = Title
        tb.FontSize = FontSizeTitle
        tb.FontWeight = FontWeights.Bold
        ' A left margin of width − text width − 10 puts the title's right edge 10 px from the
        ' control's right edge, and 5 px from the top.
        tb.Margin = New Thickness(Me.ActualWidth - clsDrawing.TextActualWidth(tb) - 10, 5, 10, 5)
        LayoutRoot.Children.Add(tb)
    End Sub
    Private Sub drawMarkers()
        Dim kStart As Komplex
        Dim kEnd As Komplex
        ' Radians per value unit. Default: (0 − π) / (50 − 0) ≈ −0.0628. update stops before this
        ' when MaxValue equals MinValue.
        Dim f As Double = (_angleMax_rad - _angleMin_rad) / (MaxValue - MinValue)
        ' Example with radius 76: large ticks are 22.8, small ticks 11.4 and the outer overhang
        ' 2.28. Every tick ends 2.28 px outside the axis and reaches inward by its own length.
        Dim ticksLarge As Double = _radiusAchse * 0.3
        Dim ticksSmall As Double = ticksLarge * 0.5
        Dim ticksEnd As Double = ticksSmall * 0.2
        Dim ptStart As Point = getPoint(_angleMin_rad)
        Dim ptEnd As Point = getPoint(_angleMax_rad)
        Dim tbMax As TextBlock = createMarkerTextBlock(MaxValue)
        Dim txtX As Double = clsDrawing.TextActualWidth(tbMax)
        Dim txtY As Double = clsDrawing.TextActualHeight(tbMax)
        ' Distance of the label anchors beyond the axis, growing with the MaxValue label width.
        ' With small ticks of 11.4 and a 20 px label: 3 + 3.42 + 6 = 12.42.
        Dim radius As Double = 3 + ticksSmall * 0.3 + txtX * 0.3
        ' An interval of 0 draws no ticks or labels of that kind.
        For i As Double = MinValue To MaxValue Step IntervalLarge
            If IntervalLarge = 0 Then Exit For
            kStart = Komplex.FromPolar(_radiusAchse - ticksLarge, _angleMin_rad + f * (i - MinValue))
            kEnd = Komplex.FromPolar(_radiusAchse + ticksEnd, _angleMin_rad + f * (i - MinValue))
            ' Polar offsets are added to the center with Im subtracted, the same y flip as
            ' getPoint.
            Dim pt1 As New Point(_ptCenter.X + kStart.Re, _ptCenter.Y - kStart.Im)
            Dim pt2 As New Point(_ptCenter.X + kEnd.Re, _ptCenter.Y - kEnd.Im)
            drawLine(pt1, pt2, _strokeAchse, 1)
        Next
        For i As Double = MinValue To MaxValue Step IntervalSmall
            If IntervalSmall = 0 Then Exit For
            kStart = Komplex.FromPolar(_radiusAchse - ticksSmall, _angleMin_rad + f * (i - MinValue))
            kEnd = Komplex.FromPolar(_radiusAchse + ticksEnd, _angleMin_rad + f * (i - MinValue))
            Dim pt1 As New Point(_ptCenter.X + kStart.Re, _ptCenter.Y - kStart.Im)
            Dim pt2 As New Point(_ptCenter.X + kEnd.Re, _ptCenter.Y - kEnd.Im)
            drawLine(pt1, pt2, _strokeAchse, 1)
        Next
        For i As Double = MinValue To MaxValue Step IntervalNumber
            If IntervalNumber = 0 Then Exit For
            Dim x As Double

            kStart = Komplex.FromPolar(_radiusAchse + radius, _angleMin_rad + f * (i - MinValue))
            tbMax = createMarkerTextBlock(i)
            txtX = clsDrawing.TextActualWidth(tbMax)
            txtY = clsDrawing.TextActualHeight(tbMax)
            ' y centers the label vertically on its anchor point.
            Dim y As Double = _ptCenter.Y - kStart.Im - txtY / 2

            Dim angle As Double = clsMathe.WinkelKontrolle(kStart.Winkel)
            ' x aligns each label by where its anchor lies. At angle 0 (right end), x = center.X +
            ' axis radius + 4, so the label starts 4 px right of the arc end. Near π (left end), x
            ' = center.X − axis radius − label width − 4, so the label ends 4 px left of it.
            ' Otherwise the label shifts left by a third of its width on the right half, or two
            ' thirds on the left half.
            If angle = 0 Then
                x = _ptCenter.X + kStart.Re - radius + 4
            ElseIf Math.Abs(angle - Math.PI) < 0.1 Then
                x = _ptCenter.X + kStart.Re - txtX + radius - 4
            ElseIf angle <= Math.PI / 2 Then
                x = _ptCenter.X + kStart.Re - txtX / 3
            ElseIf angle <= 3 * Math.PI / 2 Then
                x = _ptCenter.X + kStart.Re - txtX / 1.5
            Else
                x = _ptCenter.X + kStart.Re - txtX / 3
            End If
            tbMax.Margin = New Thickness(x, y, 0, 0)
            LayoutRoot.Children.Add(tbMax)
        Next

    End Sub
    Private Function createMarkerTextBlock(ByVal val As Double) As TextBlock

        ' update and drawMarkers also use this to measure label size. Text comes from
        ' Double.ToString, so the format follows the current culture.
        Return New TextBlock With {
        .HorizontalAlignment = HorizontalAlignment.Left,
        .VerticalAlignment = VerticalAlignment.Top,
        .TextAlignment = TextAlignment.Left,
        .Text = val.ToString,
        .FontSize = FontSizeMarker,
        .FontWeight = FontWeights.Normal,
        .FontStretch = FontStretches.SemiCondensed}

    End Function
    Private Sub drawZeiger()
        Dim eZeigerKreis As New Ellipse
        eZeigerKreis.HorizontalAlignment = HorizontalAlignment.Left
        eZeigerKreis.VerticalAlignment = VerticalAlignment.Top
        ' The hub diameter is four times the pointer thickness, e.g. 12 px for thickness 3. The
        ' margin centers it on _ptCenter because it is aligned top-left.
        eZeigerKreis.Width = StrokeThicknessZeiger * 4
        eZeigerKreis.Height = StrokeThicknessZeiger * 4
        eZeigerKreis.Margin = New Thickness(_ptCenter.X - eZeigerKreis.Width / 2, _ptCenter.Y - eZeigerKreis.Height / 2, 0, 0)
        eZeigerKreis.Fill = StrokeZeiger
        LayoutRoot.Children.Add(eZeigerKreis)

        ' Zeiger.update reads Winkel to orient the arrow. The canvas object is the same each time
        ' and is added again because update's Clear detached it.
        _zeigerCur.Winkel = convertValue2Angle(Value)
        LayoutRoot.Children.Add(_zeigerCur.MyCanvas)
    End Sub
    ''' <summary>
    ''' Statt eines Wertes wird der Winkel in Radians für die Markerstelle retourniert
    ''' </summary>
    Private Function convertValue2Angle(ByVal val As Double) As Double
        ' Clamp, then map linearly. For the default π → 0 over 0..50, value 20 gives π +
        ' 20·(−π)/50 = 0.6π, and value 80 is clamped to 50, giving 0. update draws nothing when
        ' MaxValue equals MinValue, so it never reaches a zero divisor.
        val = Math.Max(MinValue, Math.Min(MaxValue, val))
        Dim dAngle As Double = (_angleMax_rad - _angleMin_rad)
        Dim angle As Double
        angle = _angleMin_rad + (val - MinValue) * dAngle / (MaxValue - MinValue)
        Return clsMathe.WinkelKontrolle(angle)
    End Function

    Private Function getPoint(ByVal angle_rad As Double) As Point
        Return getPoint(angle_rad, _radiusAchse)

    End Function
    ''' <summary>
    ''' Es wird einfach ein Koordinatensystem herangezogen wo in der Mitte von _ptCenter der Winkel angehangen wird
    ''' </summary>
    ''' <param name="angle_rad">Der Winkel in Radiants</param>
    ''' <returns>Der Punkt der an diesem Winkel angehangen wird</returns>
    Private Function getPoint(ByVal angle_rad As Double, ByVal radius As Double) As Point
        ' Screen y grows downward, so the sine is subtracted to keep angles counterclockwise. With
        ' center (100, 112), angle π/2 and radius 76, the point is (100, 36).
        Dim pt As New Point(_ptCenter.X, _ptCenter.Y)
        pt.X += Math.Cos(angle_rad) * radius
        pt.Y -= Math.Sin(angle_rad) * radius
        Return pt
    End Function
    Public Sub drawLine(ByVal pt1 As Point, ByVal pt2 As Point, ByVal stroke As Brush, ByVal thickness As Double)
        ' This is public, so outside callers can add lines too; those are removed by the next
        ' update's Clear.
        LayoutRoot.Children.Add(clsDrawing.DrawLine(stroke, thickness, pt1.X, pt1.Y, pt2.X, pt2.Y, Nothing))
    End Sub

    Private Sub LayoutRoot_LayoutUpdated(ByVal sender As Object, ByVal e As EventArgs) Handles LayoutRoot.LayoutUpdated
    End Sub

End Class
