' Shows the elements of a distribution layout plan (VerteilerAufbauplan) on a zoomable drawing
' area with rulers, and lets the user select, edit and drag elements with raster snapping. The
' plan's settings are copied into Drawing when VAP is assigned and again on each of its
' PropertyChanged events. Drawing then fetches what to paint through the two provider delegates,
' one for the static layer and one for the drag layer. The mouse handlers run in order: press
' records a candidate object, move turns it into a drag past a threshold, and release either
' selects or asks the window's plan to place the object, with CancelDragging resetting the state.
' Most members dereference VAP and Fenster, so both must be assigned before any refresh or mouse
' input.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports Netzeditor
Imports System.Windows.Media.Effects
Imports InstromKernel
Imports WPFControls

Class AufbauplanCtrl
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Zoom level handed to Drawing in the constructor, before any plan is shown.
    ''' </summary>
    Private Const INITIAL_ZOOM As Double = 1.2

    ''' <summary>
    ''' WithEvents lets _VAP_PropertyChanged keep Drawing in step with later changes to the plan.
    ''' </summary>
    Private WithEvents _VAP As VerteilerAufbauplan

    ''' <summary>
    ''' Set when a left press hits an object, so a later move can start a drag; cleared on mouse up,
    ''' double click and lost focus.
    ''' </summary>
    Private _leftMouseButtonPressed As Boolean = False
    ''' <summary>
    ''' Becomes true through StartDragging or once the mouse has moved past the drag threshold; only
    ''' CancelDragging sets it back to false.
    ''' </summary>
    Private _isDragging As Boolean = False
    ''' <summary>
    ''' Mouse point in Drawing coordinates where the drag began; every move and release measures its
    ''' offset from here.
    ''' </summary>
    Private _initialDragPosition As Point
    Private _VAPPosDragStart As Point
    ''' <summary>
    ''' Offset applied to the dragged object's highlight in the drag layer; replaced on each move
    ''' and reset to zero by CancelDragging.
    ''' </summary>
    Private _transDrag As System.Windows.Media.TranslateTransform = Nothing
    Private _PossibleDragObjekt As Netzeditor.IVAP_Objekt = Nothing
    Private _DraggedObjekt As Netzeditor.IVAP_Objekt = Nothing
    Private _SelectedObjekt As Netzeditor.IVAP_Objekt = Nothing

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private _Fenster As VerteilerAufbauplanFenster

    Public Property VAP As VerteilerAufbauplan
        Get
            Return _VAP
        End Get
        Set(value As VerteilerAufbauplan)
            ' Compares by reference, so assigning the same plan again does not copy settings or
            ' redraw.
            If Not (ReferenceEquals(value, _VAP)) Then
                _VAP = value
                ' Axis and raster flags are copied once here because later changes reach Drawing
                ' only through the plan's PropertyChanged events.
                Me.Drawing.IsAchsenVisible = VAP.IsAchsenVisible
                Me.Drawing.ShowRasterPoints = VAP.ShowRasterPoints
                Refresh()
            End If
        End Set
    End Property

    Public Property Fenster As VerteilerAufbauplanFenster
        Get
            Return _Fenster
        End Get
        Set(value As VerteilerAufbauplanFenster)
            _Fenster = value
        End Set
    End Property

    Private ReadOnly Property IsDragging As Boolean
        Get
            Return _isDragging
        End Get
    End Property

    Public Property SelectedObjekt As Netzeditor.IVAP_Objekt
        Get
            Return _SelectedObjekt
        End Get
        Set(value As Netzeditor.IVAP_Objekt)
            ' Unchanged selections cause no redraw and raise no change notification.
            If Not ReferenceEquals(value, _SelectedObjekt) Then
                _SelectedObjekt = value
                Refresh()
                NotifyPropertyChanged("SelectedObjekt")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Dependency property so the snapped pointer position, updated on each mouse move, can be
    ''' bound in XAML; it starts as an empty string.
    ''' </summary>
    Public Shared ReadOnly MousePositionTextProperty As DependencyProperty _
        = DependencyProperty.Register("MousePositionText", GetType(String), GetType(AufbauplanCtrl), _
        New FrameworkPropertyMetadata(""))

    Public Property MousePositionText As String
        Get
            Return CStr(Me.GetValue(MousePositionTextProperty))
        End Get
        Set(value As String)
            Me.SetValue(MousePositionTextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Scroller size minus the BorderPadding margins; e.g. width 800 with left and right margins of
    ''' 10 gives 780.
    ''' </summary>
    Public ReadOnly Property ViewportSize As Size
        Get
            Return New Size(AreaScroller.ActualWidth - BorderPadding.Margin.Left - BorderPadding.Margin.Right, _
                            AreaScroller.ActualHeight - BorderPadding.Margin.Top - BorderPadding.Margin.Bottom)
        End Get
    End Property


    Public Sub New()
        InitializeComponent()
        ' Drawing calls these delegates to fetch its visuals: the static layer and the separate
        ' layer redrawn while dragging.
        Me.Drawing.VisualProvider = New DrawArea.D_VisualProvider(AddressOf Me.VisualProvider)
        Me.Drawing.VisualProviderDragging = New DrawArea.D_VisualProvider(AddressOf Me.VisualProviderDragging)
        Me.Drawing.InitialZoom = INITIAL_ZOOM
    End Sub

    Public Sub Refresh()
        ' Area size is the plan's width and height in plan units, which the rulers label as
        ' millimetres; the zoom is applied by Drawing.
        Me.Drawing.AreaSize = New Size(VAP.Breite, VAP.Hoehe)
        Me.Drawing.Refresh()
        refreshAchsen()
    End Sub

    Private Sub refreshAchsen()
        ' Both rulers are cleared every time, so switching axes off also removes what was drawn
        ' before.
        CanvasAchseX.Clear()
        CanvasAchseY.Clear()
        If Drawing.IsAchsenVisible Then
            CanvasAchseX.AddVisual(createAchseX)
            CanvasAchseY.AddVisual(createAchseY)
        End If
    End Sub

    Public Function VisualProvider() As IList(Of DrawingVisual)
        Dim list As New List(Of DrawingVisual)
        If VAP Is Nothing Then
            Return list
        End If

        For Each obj In VAP.Elemente
            list.Add(obj.VAPVisual)
        Next
        ' While dragging, the highlight belongs to the drag layer instead, so it is not drawn
        ' twice.
        If Not _isDragging AndAlso _SelectedObjekt IsNot Nothing Then
            list.Add(createSelectionVisual(_SelectedObjekt))
        End If
        Return list
    End Function

    Public Function VisualProviderDragging() As IList(Of DrawingVisual)
        Dim list As New List(Of DrawingVisual)
        ' Returns an empty list unless a drag is active, so the drag layer is blank at rest.
        If _isDragging AndAlso _DraggedObjekt IsNot Nothing Then
            Dim visual = createSelectionVisual(_DraggedObjekt)
            visual.Transform = _transDrag
            list.Add(visual)
        End If
        Return list
    End Function

    ''' <summary>
    ''' With several objects at the point, the selected one is preferred, or with iterate the next
    ''' one after it, wrapping around. E.g. hits A,B,C with B selected: iterate False gives B, True
    ''' gives C; with C selected, (2+1) Mod 3 = 0 gives A. With no selected object among them, the
    ''' first hit is returned.
    ''' </summary>
    Private Function GetObjectForPoint(pt As Point, Optional iterate As Boolean = False) As IVAP_Objekt
        If VAP Is Nothing Then
            Return Nothing
        End If

        Dim objs As List(Of IVAP_Objekt) = VAP.FindByPosition(pt.X, pt.Y, True, True, Nothing)
        If objs.Count = 0 Then
            Return Nothing
        End If

        Dim selectedIndex = -1
        For i = 0 To objs.Count - 1
            Dim obj = objs.Item(i)
            If Me.SelectedObjekt IsNot Nothing AndAlso obj Is Me.SelectedObjekt Then
                If iterate Then
                    selectedIndex = (i + 1) Mod objs.Count
                Else
                    selectedIndex = i
                End If
                Exit For
            End If
        Next
        If selectedIndex = -1 Then
            Return objs(0)
        Else
            Return objs(selectedIndex)
        End If

    End Function

    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(prop))
    End Sub

    ''' <summary>
    ''' Moves the object to the current mouse point and makes that point the drag origin, so the
    ''' next move computes its offset from there; a second call during a drag throws.
    ''' </summary>
    Public Sub StartDragging(o As IVAP_Objekt)
        If _isDragging Then
            Throw New ArgumentException("Es wird bereits ein Objekt verschoben.")
        End If
        _isDragging = True
        o.VAPPosition = Mouse.GetPosition(Drawing)
        _initialDragPosition = o.VAPPosition
        _VAPPosDragStart = o.VAPPosition
        _DraggedObjekt = o
        Fenster.Cursor = Cursors.Cross
        Drawing.Refresh()
    End Sub

    Public Sub CancelDragging(Optional cancelSelection As Boolean = True)
        ' The selection is also dropped when the selected object is no longer part of the plan.
        cancelSelection = cancelSelection OrElse (_SelectedObjekt IsNot Nothing AndAlso Not VAP.Contains(_SelectedObjekt))
        ' A full redraw happens only when a drag was active or the selection is cleared; the
        ' cursor is reset in every case.
        Dim refreshArea As Boolean = _isDragging OrElse cancelSelection
        _transDrag = New TranslateTransform
        _DraggedObjekt = Nothing
        _PossibleDragObjekt = Nothing
        _isDragging = False
        If cancelSelection AndAlso _SelectedObjekt IsNot Nothing Then
            _SelectedObjekt = Nothing
            NotifyPropertyChanged("SelectedObjekt")
        End If
        Fenster.Cursor = Cursors.Arrow
        If refreshArea Then Refresh()
    End Sub

    Private Function createSelectionVisual(o As Netzeditor.IVAP_Objekt) As DrawingVisual
        If o Is Nothing Then
            Return Nothing
        End If

        Dim visual As New DrawingVisual
        Dim dc As DrawingContext = visual.RenderOpen

        Dim br As New SolidColorBrush(Colors.Yellow)
        br.Opacity = 0.3
        ' Highlight is a 30% opaque yellow rectangle with a 2 px dark orange border over the
        ' object's plan bounds.
        dc.DrawRectangle(br, New Pen(Brushes.DarkOrange, 2), New Rect(o.VAPPosition.X, o.VAPPosition.Y, o.VAPBreite, o.VAPHoehe))
        dc.Close()
        Return visual
    End Function

    ''' <summary>
    ''' Draws the horizontal ruler with X values into CanvasAchseY. Ticks are every 50 mm, starting
    ''' at the first multiple not left of the scroll offset. E.g. offset 130 px and zoom factor 1.2:
    ''' 130/1.2/50 = 2.17, rounded up to 3, so the first tick is 150 mm at 150*1.2-130 = 50 px.
    ''' </summary>
    Private Function createAchseY() As DrawingVisual
        Dim visual_x As New DrawingVisual
        Dim dc_x As DrawingContext = visual_x.RenderOpen

        Dim raster As Double = 50 'raster in mm
        Dim start_x As Integer = 0
        If AreaScroller.HorizontalOffset > 0 Then
            start_x = CType(raster * Int(Math.Ceiling(AreaScroller.HorizontalOffset / Drawing.ZoomFactorReal / raster)), Integer)
        End If
        Dim height As Double = CanvasAchseY.Height
        While start_x <= VAP.Breite
            Dim x As Double = start_x * Drawing.ZoomFactorReal - AreaScroller.HorizontalOffset
            dc_x.DrawLine(x, height - 5, x, height, clsDef.VAPTheme.PenLight)
            ' Each label is centred in a 50-unit-wide box around its tick.
            dc_x.DrawTextCentered(start_x.ToString, New Point(x - (raster / 2), height - 18), raster, FontWeights.Normal, 10, False)
            start_x += raster
        End While
        ' Baseline runs to the plan's right edge, shifted by the same scroll offset as the ticks.
        dc_x.DrawLine(0, CanvasAchseY.Height, VAP.Breite * Drawing.ZoomFactorReal - AreaScroller.HorizontalOffset, CanvasAchseY.Height, clsDef.VAPTheme.Pen)

        dc_x.Close()
        Return visual_x
    End Function

    ''' <summary>
    ''' Vertical counterpart drawn into CanvasAchseX: Y values every 50 mm, ticks at the right edge
    ''' and labels right-aligned 7 px before it.
    ''' </summary>
    Private Function createAchseX() As DrawingVisual
        Dim visual_y As New DrawingVisual
        Dim dc_y As DrawingContext = visual_y.RenderOpen

        Dim raster As Double = 50 'raster in mm
        Dim start_y As Integer = 0
        If AreaScroller.VerticalOffset > 0 Then
            start_y = CType(raster * Int(Math.Ceiling(AreaScroller.VerticalOffset / Drawing.ZoomFactorReal / raster)), Integer)
        End If
        Dim width As Double = CanvasAchseX.Width
        While start_y <= VAP.Hoehe
            Dim y As Double = start_y * Drawing.ZoomFactorReal - AreaScroller.VerticalOffset
            dc_y.DrawLine(width - 5, y, width, y, clsDef.VAPTheme.PenLight)
            dc_y.DrawTextEx(start_y.ToString, New Point(0, y - 7), width - 7, FontWeights.Normal, Brushes.Black, 10, TextAlignment.Right, False)
            start_y += raster
        End While
        dc_y.DrawLine(CanvasAchseX.Width, 0, CanvasAchseX.Width, VAP.Hoehe * Drawing.ZoomFactorReal - AreaScroller.VerticalOffset, clsDef.VAPTheme.Pen)
        dc_y.Close()

        Return visual_y
    End Function

    Private Sub AufbauplanCtrl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    End Sub

    Private Sub AreaScroller_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles AreaScroller.PreviewMouseDown
        Dim VAPpos As Point = e.GetPosition(Drawing)

        'klick auf Zeichnungsfläche (zum Selektieren, Verschieben etc.) abfangen
        'margin von ScrollViewer berücksichtigen
        Dim r As Rect = New Rect(0, 0, AreaScroller.ViewportWidth, AreaScroller.ViewportHeight)
        ' The rectangle covers only the viewport, so presses on the scrollbars or padding fall
        ' through to the ScrollViewer.
        If Not r.Contains(e.GetPosition(AreaScroller)) Then Exit Sub 'click liegt außerhlb der sichtbaren Zeichnungsfläche -> ignorieren

        If e.ChangedButton = MouseButton.Right Then
            If _isDragging Then 'abort dragging
                CancelDragging()
            Else 'Kontextmenü vorbereiten
                ' A right click selects whatever lies under the pointer, possibly nothing, before
                ' the window's context menu opens.
                SelectedObjekt = GetObjectForPoint(VAPpos)
                Fenster.ShowContextMenu()
            End If
        ElseIf e.ChangedButton = MouseButton.Left AndAlso Not _isDragging Then
            'possible dragging
            _PossibleDragObjekt = GetObjectForPoint(VAPpos)
            If _PossibleDragObjekt IsNot Nothing Then
                _leftMouseButtonPressed = True
                _initialDragPosition = VAPpos
                _VAPPosDragStart = _PossibleDragObjekt.VAPPosition
                ' Capturing the mouse keeps move and release events coming even when the pointer
                ' leaves the control.
                AreaScroller.CaptureMouse()
            End If
        End If
        ' Every press inside the viewport is marked handled, so the ScrollViewer does not also act
        ' on it.
        e.Handled = True
    End Sub

    Private Sub AreaScroller_PreviewMouseMove(sender As Object, e As MouseEventArgs) Handles AreaScroller.PreviewMouseMove
        Dim VAPpos As Point = e.GetPosition(Drawing)
        Dim Diff As Vector = VAPpos - _initialDragPosition
        If _isDragging Then
            _transDrag = New TranslateTransform
            ' Snaps the would-be position to the raster and turns it back into an offset, so the
            ' highlight jumps between raster points; the object's own position is not changed
            ' while moving.
            Diff = VAP.RasterKorrektur(_DraggedObjekt.VAPPosition + Diff) - _DraggedObjekt.VAPPosition
            _transDrag.X = Diff.X
            _transDrag.Y = Diff.Y
            Drawing.RefreshDragged()
        ElseIf _leftMouseButtonPressed And Not IsDragging Then
            ' The threshold is divided by the zoom factor so the pixel distance needed to start a
            ' drag stays the same at any zoom.
            If Math.Abs(Diff.Length) > DrawArea.MOUSE_DRAG_DELTA / Drawing.ZoomFactorReal Then
                Fenster.Cursor = Cursors.Hand
                _DraggedObjekt = _PossibleDragObjekt
                _isDragging = True
                ' Full redraw moves the highlight from the static layer to the drag layer.
                Drawing.Refresh()
            End If
        End If

        ' Status text shows the snapped position rounded to whole millimetres, whether or not a
        ' drag is active.
        Dim vappoint As Point = VAP.RasterKorrektur(VAPpos)
        MousePositionText = Format(Math.Round(vappoint.X), "0") & ", " & Format(Math.Round(vappoint.Y), "0") & " mm"
    End Sub

    Private Sub AreaScroller_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles AreaScroller.PreviewMouseUp
        Dim VAPpos As Point = e.GetPosition(Drawing)
        Dim Diff As Vector = VAPpos - _initialDragPosition
        Dim r As Rect = New Rect(0, 0, AreaScroller.ViewportWidth, AreaScroller.ViewportHeight)
        If Not _isDragging Then
            'click on background -> deselect
            If e.ChangedButton = MouseButton.Left AndAlso r.Contains(e.GetPosition(AreaScroller)) Then
                ' Without a drag, a left release picks the object under the pointer; clicking
                ' empty background yields Nothing and deselects, and Ctrl cycles through stacked
                ' objects.
                SelectedObjekt = GetObjectForPoint(VAPpos, _
                                                   Keyboard.IsKeyDown(Key.LeftCtrl) OrElse Keyboard.IsKeyDown(Key.RightCtrl))
            End If
        ElseIf r.Contains(e.GetPosition(AreaScroller)) Then
            'drag&drop beendet -> versuch dragged objekt auf VAP einzufügen
            'Hier auf raster einloggen
            Dim VAPPosNeu As New Point(_DraggedObjekt.VAPPosition.X + Diff.X, _DraggedObjekt.VAPPosition.Y + Diff.Y)
            ' Drop target is the object's position plus the mouse offset, snapped the same way as
            ' during the move.
            Dim VAPPosRaster As Point = VAP.RasterKorrektur(VAPPosNeu)
            ' On success CancelDragging clears the drag and selection; on failure a message is
            ' shown and the drag stays active, so the highlight keeps following the mouse. A
            ' release outside the viewport also leaves the drag active.
            If Fenster.VAP.Add(_DraggedObjekt, VAPPosRaster, True) = True Then
                CancelDragging()
            Else
                Anwendung.Hinweis(Anwendung.Translate("Das Verschieben an diese Position ist nicht möglich!"), "", MessageBoxButton.OK, Nothing)
            End If
            e.Handled = True
        End If
        ' Releases that ended a press on an object are handled here so the ScrollViewer does not
        ' react to them.
        If _leftMouseButtonPressed Then
            e.Handled = True
        End If

        _leftMouseButtonPressed = False
        ' Pending-press state and mouse capture are always reset, whatever branch ran above.
        AreaScroller.ReleaseMouseCapture()
    End Sub

    Private Sub AreaScroller_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles AreaScroller.PreviewMouseDoubleClick
        Dim r As Rect = New Rect(0, 0, AreaScroller.ViewportWidth, AreaScroller.ViewportHeight)
        If Not r.Contains(e.GetPosition(AreaScroller)) Then Exit Sub
        ' Ctrl is excluded because Ctrl-clicks cycle the selection instead of editing.
        If SelectedObjekt IsNot Nothing _
            AndAlso Not Keyboard.IsKeyDown(Key.LeftCtrl) _
            AndAlso Not Keyboard.IsKeyDown(Key.RightCtrl) Then
            If SelectedObjekt.Edit(Fenster) Then
                Refresh()
            End If
            e.Handled = True
        End If

        ' Any drag is cancelled but the selection is kept, because the double click itself has
        ' just selected the object.
        CancelDragging(False)
        _leftMouseButtonPressed = False
        AreaScroller.ReleaseMouseCapture()
    End Sub

    Private Sub AreaScroller_LostFocus(sender As Object, e As RoutedEventArgs) Handles AreaScroller.LostFocus
        _leftMouseButtonPressed = False
        ' Losing focus aborts a pending or active drag but keeps the selection.
        CancelDragging(False)
    End Sub

    Public Sub SetPrintMode(enable As Boolean)
        If enable Then
            ' Print mode hides scrollbars and raster points; leaving it takes the raster setting
            ' back from the plan.
            AreaScroller.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
            AreaScroller.VerticalScrollBarVisibility = ScrollBarVisibility.Hidden
            Drawing.ShowRasterPoints = False
        Else
            AreaScroller.HorizontalScrollBarVisibility = ScrollBarVisibility.Visible
            AreaScroller.VerticalScrollBarVisibility = ScrollBarVisibility.Visible
            Drawing.ShowRasterPoints = _VAP.ShowRasterPoints
        End If
    End Sub

    Private Sub AreaScroller_ScrollChanged(sender As System.Object, e As System.Windows.Controls.ScrollChangedEventArgs) Handles AreaScroller.ScrollChanged
        ' Ruler ticks depend on the scroll offsets, so they are redrawn on every scroll.
        refreshAchsen()
    End Sub

    Private Sub _VAP_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _VAP.PropertyChanged
        ' Zoom and axis visibility also redraw the rulers, because tick positions and ruler
        ' visibility depend on them; other property names are ignored.
        If e.PropertyName = "ZoomFactor" Then
            Drawing.ZoomFactor = _VAP.ZoomFactor
            refreshAchsen()
        ElseIf e.PropertyName = "RasterOffset" Then
            Drawing.RasterOffset = _VAP.RasterOffset
        ElseIf e.PropertyName = "ShowRasterPoints" Then
            Drawing.ShowRasterPoints = _VAP.ShowRasterPoints
        ElseIf e.PropertyName = "IsAchsenVisible" Then
            Drawing.IsAchsenVisible = _VAP.IsAchsenVisible
            refreshAchsen()
        End If

    End Sub

End Class
