Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Windows

Public Module Extensions
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetScreen(ByVal window As Window) As Windows.Rect
        ' Screen.FromHandle picks the monitor holding the largest part of the window, and
        ' WorkingArea leaves out the taskbar.
        Dim helper As New Interop.WindowInteropHelper(window)
        Dim workingArea As System.Drawing.Rectangle = System.Windows.Forms.Screen.FromHandle(helper.Handle()).WorkingArea
        Return New System.Windows.Rect(workingArea.Left, workingArea.Top, workingArea.Width, workingArea.Height)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub DrawTextCentered(ByVal dc As DrawingContext, ByVal txt As String, ByVal pt As Point, ByVal maxWidth As Double, ByVal fontWeight As FontWeight, Optional ByVal fontSize As Double = 7, Optional ByVal vertikalSpiegeln As Boolean = False)
        DrawTextEx(dc, txt, pt, maxWidth, fontWeight, Media.Brushes.Black, fontSize, TextAlignment.Center, vertikalSpiegeln)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub DrawTextEx(ByVal dc As DrawingContext, ByVal txt As String, ByVal pt As Point, ByVal maxWidth As Double, ByVal fontWeight As FontWeight, ByVal clr As Brush, Optional ByVal fontSize As Double = 7, Optional ByVal alignment As TextAlignment = TextAlignment.Center, Optional ByVal vertikalSpiegeln As Boolean = False)
        ' Null, empty or whitespace text draws nothing and pushes no transform.
        If Not String.IsNullOrWhiteSpace(txt) Then
            Dim def As New FormattedText(txt, Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface("Verdana"), fontSize, clr)
            def.MaxTextWidth = maxWidth
            def.TextAlignment = alignment
            def.SetFontWeight(fontWeight)
            If vertikalSpiegeln Then
                ' Mirrors about the horizontal line through the text's middle, so the text flips
                ' in place. With pt.Y = 10 and a text height of 12, the axis is y = 16.
                dc.PushTransform(New ScaleTransform(1, -1, 0, pt.Y + def.Height / 2))
            End If

            dc.DrawText(def, pt)
            ' Pop only when a transform was pushed, so that pushes and pops stay paired on the
            ' context.
            If vertikalSpiegeln Then
                dc.Pop()
            End If
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub DrawLine(ByVal dc As DrawingContext, ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal pen As Windows.Media.Pen)
        dc.DrawLine(pen, New Point(x0, y0), New Point(x1, y1))
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub DrawArc(ByVal dc As DrawingContext, ByVal brush As Windows.Media.Brush, ByVal pen As Windows.Media.Pen, ByVal rct As Rect, ByVal startDeg As Double, ByVal sweepDeg As Double)
        Dim arc As GeometryDrawing = CreateArcDrawing(rct, startDeg, sweepDeg)
        dc.DrawGeometry(brush, pen, arc.Geometry)
    End Sub

    ''' <summary>
    ''' Returns a arc in a size fitting into the rect.
    ''' </summary>
    ''' <param name="rct">The surrounding rect.</param>
    ''' <param name="startDeg">The start angle in degrees.</param>
    ''' <param name="sweepDeg">The sweep angle in degrees.</param>
    ''' <remarks>The arc will be a part of the ellipse fitting into rect. 0° is at the right (east position). A negative sweep angle turns counter clockwise,
    ''' while a positive sweep goes clockwise.
    ''' </remarks>
    ''' <returns>An ellipse ark as specified by the parameters.</returns>
    Private Function CreateArcDrawing(ByVal rct As Rect, ByVal startDeg As Double, ByVal sweepDeg As Double) As GeometryDrawing
        ' Degrees to radians: 90° gives π/2.
        Dim radStart As Double = startDeg * Math.PI / 180
        Dim radSweep As Double = sweepDeg * Math.PI / 180
        Dim halfW As Double = rct.Width / 2
        Dim halfH As Double = rct.Height / 2
        ' ArcTo can take two arcs between the same end points, and this flag picks the longer one
        ' for sweeps beyond 180°.
        Dim isLargeArc As Boolean = System.Math.Abs(sweepDeg) > 180
        ' A negative sweep runs counterclockwise, any other clockwise. The y axis
        ' points down, so clockwise is as seen on screen.
        Dim direction As SweepDirection = If(sweepDeg < 0, SweepDirection.Counterclockwise, SweepDirection.Clockwise)
        Dim startPoint As Point
        Dim endPoint As Point
        Dim arcGeometry As StreamGeometry

        ' A point on the ellipse is the centre plus cos·halfW and sin·halfH. For Rect(0,0,100,50)
        ' at 0° this is (100,25), and at 90° it is (50,50).
        startPoint = New Point(rct.X + halfW + Math.Cos(radStart) * halfW, rct.Y + halfH + Math.Sin(radStart) * halfH)
        endPoint = New Point(rct.X + halfW + Math.Cos(radStart + radSweep) * halfW, rct.Y + halfH + Math.Sin(radStart + radSweep) * halfH)
        arcGeometry = New StreamGeometry
        Using path As StreamGeometryContext = arcGeometry.Open
            ' The figure is open and unfilled, so the arc renders as a stroke.
            path.BeginFigure(startPoint, False, False)
            path.ArcTo(endPoint, New Size(halfW, halfH), 0, isLargeArc, direction, True, False)
        End Using
        Return New GeometryDrawing With {.Geometry = arcGeometry}
    End Function
End Module
