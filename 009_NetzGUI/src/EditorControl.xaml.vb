' Provides a WPF editing surface for a clsNetz. A private Canvas subclass hosts the net's
' DrawingVisuals directly, scales them by a zoom factor and sizes itself from their translations.
' The control places that canvas in InteractionScrollViewer and turns mouse and key input into
' calls on Net.NetzBefehle. The mouse handlers convert viewport pixels to net units as (position +
' scroll offset) / zoom and share flags for pending drags, active drags, rectangle selection and
' panning: MouseDown arms an operation, MouseMove promotes it once a threshold is crossed, and
' MouseUp completes it and clears the flags. The net's redraw, edit, measure and selection events
' are subscribed in the Net setter and lead back to NetzZeichnen, the editing dialogs or this
' control's own events.
Imports Netzeditor
Imports InstromKernel
Imports Netzeditor.clsDef
Imports Netzeditor.clsNetzZeichnen
Imports Netzeditor.clsNetzDarstellung
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Collections.ObjectModel

Public Partial Class EditorControl
    Inherits UserControl

    ''' <summary>
    ''' Distance in screen pixels that the mouse must travel before a pending drag or rectangle
    ''' selection becomes active. Callers divide it by Zoom because they compare it with distances
    ''' in net units.
    ''' </summary>
    Private MOUSEDRAGDELTA As Double = 10
    ''' <summary>
    ''' Zoom change applied per mouse wheel event and per +/- key press. The canvas ignores results
    ''' outside its allowed zoom range.
    ''' </summary>
    Public MOUSEWHEELSTEP As Double = 0.05

    ''' <summary>
    ''' Raised by MarkObjectEditMode after the net has been asked to mark the object under a point
    ''' in edit mode.
    ''' </summary>
    Public Event SelectedItemChangedEditMode()
    ''' <summary>
    ''' Raised in print-area mode when a left click makes GetNextDruckbereichFor return True.
    ''' </summary>
    Public Event SelectionClicked()
    ''' <summary>
    ''' Forwarded from the net's ObjectSelectionChanged event, just before a redraw is requested.
    ''' </summary>
    Public Event ObjectSelectionChanged()

    Public Delegate Sub ClickHandler(ec As EditorControl, e As System.Windows.Input.MouseButtonEventArgs)
    Public Delegate Function ContextMenuDelegate(ec As EditorControl) As ContextMenu

    ''' <summary>
    ''' Called on a right click that reaches the context-menu step. If the provider is Nothing or
    ''' returns Nothing, no menu opens.
    ''' </summary>
    Public Property ContextMenuProvider As ContextMenuDelegate
    ''' <summary>
    ''' Receives double clicks that are not left-button double clicks in Bearbeitung mode.
    ''' </summary>
    Public Property DoubleClickHandler As ClickHandler
    ''' <summary>
    ''' Receives mouse-up events inside the viewport that do not end a rectangle selection.
    ''' </summary>
    Public Property SingleClickHandler As ClickHandler

    Private _net As clsNetz

    ''' <summary>
    ''' Canvas that hosts DrawingVisual objects directly as both logical and visual children,
    ''' instead of UIElements. It keeps net drawings and drag previews in separate lists. A
    ''' ScaleTransform in RenderTransform applies the zoom, and Width and Height are derived from
    ''' the unscaled extent so that the surrounding ScrollViewer gets correct scroll ranges.
    ''' </summary>
    Private Class EditorCanvas
        Inherits Canvas

        ''' <summary>
        ''' Zoom used for the first drawing on an empty canvas, for Ctrl+0 and for Reset.
        ''' </summary>
        Public Const INITIALZOOMFACTOR As Double = 0.5

        Protected _zoomFactor As Double = INITIALZOOMFACTOR
        Protected _drawingVisuals As New List(Of DrawingVisual)
        Protected _dragVisuals As New List(Of DrawingVisual)
        ''' <summary>
        ''' Unscaled extent of the drawing, computed from the visuals' translations when
        ''' DrawingVisuals is assigned. Multiplied by the zoom, it gives Width and Height.
        ''' </summary>
        Protected _desiredSize As New Size(0, 0)

        ''' <summary>
        ''' Drawing visuals come first and drag visuals come last in the child order, so drag
        ''' previews render above the net.
        ''' </summary>
        Protected Overrides ReadOnly Property VisualChildrenCount() As Integer
            Get
                Return _drawingVisuals.Count + _dragVisuals.Count
            End Get
        End Property
        ''' <summary>
        ''' The index covers _drawingVisuals first, then continues into _dragVisuals. For example,
        ''' with 5 drawing visuals, index 6 returns _dragVisuals(1).
        ''' </summary>
        Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
            If index < _drawingVisuals.Count Then
                Return _drawingVisuals(index)
            Else
                Return _dragVisuals(index - _drawingVisuals.Count)
            End If
        End Function

        ''' <summary>
        ''' Replaces the whole drawing. Every visual added through AddChild also lives in
        ''' _drawingVisuals, so overlays such as print areas, the selection rectangle or the drop
        ''' border are removed by an assignment here as well.
        ''' </summary>
        Public Property DrawingVisuals() As List(Of DrawingVisual)
            Get
                Return _drawingVisuals
            End Get
            Set(ByVal value As List(Of DrawingVisual))

                ' An empty canvas resets the zoom to the initial factor before the new content
                ' arrives. This also happens when the previous drawing contained no visuals.
                If _drawingVisuals.Count = 0 Then
                    PerformZoom(INITIALZOOMFACTOR)
                End If

                'alte Visuals entfernen
                For Each v As Visual In _drawingVisuals
                    RemoveVisual(v)
                Next v
                _drawingVisuals.Clear()
                ' The extent is rebuilt from scratch, so the canvas can shrink when objects are
                ' removed.
                _desiredSize = New Size(0, 0)

                'neue Visuals hinzufügen
                For Each child As DrawingVisual In value
                    If child IsNot Nothing Then

                        'Visual zeichnen und hinzufügen
                        AddVisual(child)
                        _drawingVisuals.Add(child)

                        'Größe bestimmen
                        Dim translation As TranslateTransform = DirectCast(DirectCast(child.Transform, TransformGroup).Children(0), TranslateTransform)
                        ' The extent is each visual's translation plus a 100-unit margin, keeping
                        ' the maximum. For example, a visual at (250, 40) raises the extent to at
                        ' least 350 by 140.
                        _desiredSize.Width = IIf((translation.X + 100) > _desiredSize.Width, translation.X + 100, _desiredSize.Width)
                        _desiredSize.Height = IIf((translation.Y + 100) > _desiredSize.Height, translation.Y + 100, _desiredSize.Height)
                    End If
                Next child

                'Tatsächliche Größe setzen
                If KeepSize = False Then
                    ' At zoom 0.5, an extent of 350 by 140 gives a canvas of 175 by 70 pixels.
                    Width = _desiredSize.Width * _zoomFactor
                    Height = _desiredSize.Height * _zoomFactor
                End If
            End Set
        End Property
        ''' <summary>
        ''' Replaces the drag previews without touching the drawing list, the extent or the canvas
        ''' size.
        ''' </summary>
        Public Property DragVisuals() As List(Of DrawingVisual)
            Get
                Return _dragVisuals
            End Get
            Set(ByVal value As List(Of DrawingVisual))

                'alte Visuals entfernen
                For Each v As Visual In _dragVisuals
                    RemoveVisual(v)
                Next v
                _dragVisuals.Clear()

                'neue Visuals hinzufügen und zeichnen
                For Each child As DrawingVisual In value
                    If child IsNot Nothing Then
                        AddVisual(child)
                        _dragVisuals.Add(child)
                    End If
                Next child
            End Set
        End Property

        ''' <summary>
        ''' Reads return the current factor. Writes go through PerformZoom, which silently ignores
        ''' values outside its range.
        ''' </summary>
        Public Property Zoom() As Double
            Get
                Return _zoomFactor
            End Get
            Set(ByVal value As Double)
                PerformZoom(value)
            End Set
        End Property
        ''' <summary>
        ''' Unscaled extent, in net units.
        ''' </summary>
        Public ReadOnly Property PhysicalSize() As Size
            Get
                Return _desiredSize
            End Get
        End Property

        Private _keepSize As Boolean

        ''' <summary>
        ''' When True, assigning DrawingVisuals leaves Width and Height unchanged. PerformZoom still
        ''' resizes regardless of this flag.
        ''' </summary>
        Public Property KeepSize As Boolean
            Get
                Return _keepSize
            End Get
            Set(value As Boolean)
                _keepSize = value
            End Set
        End Property

        ''' <summary>
        ''' The later assignments take effect: a transparent (hit-testable) background so empty
        ''' areas still receive mouse input, top-left anchoring, and a TransformGroup whose only
        ''' child is the ScaleTransform that PerformZoom casts.
        ''' </summary>
        Public Sub New()
            Background = New SolidColorBrush(Colors.Transparent)
            HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
            VerticalAlignment = System.Windows.VerticalAlignment.Stretch

            Background = New SolidColorBrush(Colors.Transparent)
            HorizontalAlignment = System.Windows.HorizontalAlignment.Left
            VerticalAlignment = System.Windows.VerticalAlignment.Top
            Dim group As New TransformGroup
            group.Children.Add(New ScaleTransform(_zoomFactor, _zoomFactor))
            RenderTransform = group
        End Sub

        ''' <summary>
        ''' Overlay visuals are added to the drawing list. They do not enlarge the extent, and the
        ''' next DrawingVisuals assignment drops them.
        ''' </summary>
        Public Sub AddChild(child As DrawingVisual)
            AddVisual(child)
            _drawingVisuals.Add(child)
        End Sub

        Public Sub RemoveChild(child As DrawingVisual)
            RemoveVisual(child)
            _drawingVisuals.Remove(child)
        End Sub

        ''' <summary>
        ''' A hosted visual has to be registered as both a logical and a visual child so that it
        ''' renders and takes part in hit testing and GetVisualChild.
        ''' </summary>
        Private Sub AddVisual(ByRef child As DrawingVisual)
            Try

                Me.AddLogicalChild(child)
                Me.AddVisualChild(child)
            Catch
                Throw
            End Try
        End Sub

        Private Sub RemoveVisual(ByRef child As Visual)
            Me.RemoveLogicalChild(child)
            Me.RemoveVisualChild(child)
        End Sub

        ''' <summary>
        ''' Accepts only factors strictly between 0.01 and 10; anything else leaves the zoom
        ''' unchanged. For example, stepping down from 0.5 by 0.05 stops once the next step would
        ''' fall to about 0.
        ''' </summary>
        Private Sub PerformZoom(ByVal zoomFactor As Double)
            If zoomFactor > 0.01 And zoomFactor < 10.0 Then
                _zoomFactor = zoomFactor

                'Transformation anpassen
                Dim group As TransformGroup = DirectCast(RenderTransform, TransformGroup)
                ' Children(0) must be the ScaleTransform created in the constructor.
                DirectCast(group.Children(0), ScaleTransform).ScaleX = _zoomFactor
                DirectCast(group.Children(0), ScaleTransform).ScaleY = _zoomFactor

                'Größe ändern
                RenderSize = New System.Windows.Size(_desiredSize.Width * _zoomFactor, _desiredSize.Height * _zoomFactor)
                Width = _desiredSize.Width * _zoomFactor
                Height = _desiredSize.Height * _zoomFactor
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The single canvas instance. The constructor sets it as the ScrollViewer content, and every
    ''' mouse coordinate conversion reads its zoom.
    ''' </summary>
    Private _editorCanvas As New EditorCanvas

    ''' <summary>
    ''' Last mouse position relative to this control. MouseMove rewrites it after every move, so the
    ''' differences taken from it are per-move deltas in screen pixels.
    ''' </summary>
    Private _leftMouseButtonDownPosition As Point
    Private _leftMouseButtonPressed As Boolean = False

    ''' <summary>
    ''' Highlight of the insertion rectangle during a drag. It is recreated on each drag move whose
    ''' position is allowed, and removed on the next move and on mouse up.
    ''' </summary>
    Private _operantBorder As DrawingVisual = Nothing
    Private _isDragging As Boolean = False
    ''' <summary>
    ''' Holds the net-unit point where the left button went down for a drag. Once the drag starts,
    ''' it holds the offset between the pointer and that start point, applied once in
    ''' onObjektDragMove.
    ''' </summary>
    Private _initialDragPosition As Point
  
    ''' <summary>
    ''' The getter yields Nothing. The setter converts net visuals into canvas drag previews, giving
    ''' each one a TransformGroup whose first child is a TranslateTransform at its X/Y position, as
    ''' the canvas and onObjektDragMove require. Assigning Nothing clears the previews.
    ''' </summary>
    Public Property DragVisuals() As List(Of clsNetzZeichnen.clsNetzVisual)
        Get
            Return Nothing
        End Get
        Set(value As List(Of clsNetzZeichnen.clsNetzVisual))

            Dim visuals As New List(Of DrawingVisual)
            If value IsNot Nothing Then

                For Each dragVisual As clsNetzZeichnen.clsNetzVisual In value
                    Dim dv As DrawingVisual = dragVisual.Visual
                    Dim transform As New TransformGroup
                    transform.Children.Add(New TranslateTransform(dragVisual.X, dragVisual.Y))
                    dv.Transform = transform
                    visuals.Add(dv)
                Next dragVisual
            End If
            _editorCanvas.DragVisuals = visuals
        End Set
    End Property
    ''' <summary>
    ''' Switches the net whose events drive this control. Handlers are detached from the previous
    ''' net before being attached to the new one, so no event is subscribed twice. The value must
    ''' not be Nothing, because the AddHandler lines dereference it.
    ''' </summary>
    Public Property Net As clsNetz
        Get
            Return _net
        End Get
        Set(value As clsNetz)

            If _net IsNot Nothing Then
                RemoveHandler _net.NetzBefehle.NetzNeuzeichnen, AddressOf Update
                RemoveHandler _net.NetzBefehle.ObjektBearbeiten, AddressOf EditObject
                RemoveHandler _net.NetzBefehle.MessenAusfuehren, AddressOf Messen
                RemoveHandler _net.NetzBefehle.ObjectSelectionChanged, AddressOf NetzBearbeiten_ObjectSelectionChanged
            End If

            _net = value
            AddHandler _net.NetzBefehle.NetzNeuzeichnen, AddressOf Update
            AddHandler _net.NetzBefehle.ObjektBearbeiten, AddressOf EditObject
            AddHandler _net.NetzBefehle.MessenAusfuehren, AddressOf Messen
            AddHandler _net.NetzBefehle.ObjectSelectionChanged, AddressOf NetzBearbeiten_ObjectSelectionChanged
        End Set
    End Property

    ''' <summary>
    ''' Top-left visible point in net units. For example, a scroll offset of (300, 200) at zoom 0.5
    ''' gives (600, 400).
    ''' </summary>
    Public ReadOnly Property ViewOffset() As Point
        Get
            Return New Point(InteractionScrollViewer.HorizontalOffset / Zoom, InteractionScrollViewer.VerticalOffset / Zoom)
        End Get
    End Property
    Public Property Zoom() As Double
        Get
            Return _editorCanvas.Zoom
        End Get
        Set(ByVal value As Double)
            _editorCanvas.Zoom = value
        End Set
    End Property
    Public ReadOnly Property PhysicalSize As Size
        Get
            Return _editorCanvas.PhysicalSize
        End Get
    End Property
    ''' <summary>
    ''' Setting True only repaints. Setting False also ends any pending drag and empties the drag
    ''' previews, which also happens when a drag fails to start.
    ''' </summary>
    Private Property IsDragging As Boolean
        Get
            Return _isDragging
        End Get
        Set(value As Boolean)
            _isDragging = value

            If _isDragging Then
                _editorCanvas.InvalidateVisual()
            Else
                _prepareForDragging = False
                _editorCanvas.DragVisuals = New List(Of Windows.Media.DrawingVisual)
            End If
        End Set
    End Property

    Private _objectInfo As ObservableCollection(Of clsGridViewInfoItem) = New ObservableCollection(Of clsGridViewInfoItem)
    ''' <summary>
    ''' Object and position from the last StatusInfo call. updateObjektInfo rebuilds the info list
    ''' only when either one changes.
    ''' </summary>
    Private _lastInfoObject As clsObjekt = Nothing
    ''' <summary>
    ''' Starts at -1, so the first call with a hit object rebuilds the list.
    ''' </summary>
    Private _lastPos As Int16 = -1

    Public Property ObjectInfo() As ObservableCollection(Of clsGridViewInfoItem)
        Get
            Return _objectInfo
        End Get
        Set(ByVal value As ObservableCollection(Of clsGridViewInfoItem))
            _objectInfo = value
        End Set
    End Property

    Private _fetchObjectInfo As Boolean = True
    ''' <summary>
    ''' Turning this off replaces the info list with 12 blank rows. updateObjektInfo then keeps it
    ''' blank and pads it to 16 rows.
    ''' </summary>
    Public Property FetchObjectInfo As Boolean
        Get
            Return _fetchObjectInfo
        End Get
        Set(value As Boolean)
            _fetchObjectInfo = value
            If Not _fetchObjectInfo Then
                ObjectInfo.Clear()
                For i = 0 To 11
                    _objectInfo.Add(New clsGridViewInfoItem("", ""))
                Next
            End If
        End Set
    End Property

    Public ReadOnly Property Canvas() As Canvas
        Get
            Return _editorCanvas
        End Get
    End Property

    ''' <summary>
    ''' Rectangle selection has two stages: prepare (button down on empty space) and selecting
    ''' (after the mouse has moved past the threshold). CancelRectSelection clears both.
    ''' </summary>
    Private _prepareForRectSelection As Boolean = False
    Private _isSelectingRect As Boolean = False
    Private _ptRectSelectionStart As Point = New Point()
    ''' <summary>
    ''' Current rubber-band visual. It is rebuilt on every mouse move while selecting.
    ''' </summary>
    Private _selectionRectangle As DrawingVisual = Nothing

    Private _editorModus As EditorModus = EditorModus.Bearbeitung

    ''' <summary>
    ''' The new mode is also pushed to the net when the net's own mode differs, so the two stay in
    ''' step even when this control's value is already equal.
    ''' </summary>
    Public Property EditorModus As EditorModus
        Get
            Return _editorModus
        End Get
        Set(mode As EditorModus)
            If mode <> _editorModus Then
                _editorModus = mode
            End If
            If Net IsNot Nothing AndAlso Net.EditorModus <> mode Then
                Net.EditorModus = mode
            End If
        End Set
    End Property

    ''' <summary>
    ''' Rectangle selection is allowed only in selection mode and print-area mode.
    ''' </summary>
    Public ReadOnly Property CanSelectRect As Boolean
        Get
            Return EditorModus = EditorModus.Auswahl Or EditorModus = EditorModus.Druckbereich
        End Get
    End Property

    ''' <summary>
    ''' The canvas becomes the scroll viewer's content only after InitializeComponent has created
    ''' InteractionScrollViewer.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        InteractionScrollViewer.Content = _editorCanvas
    End Sub


#Region "Maus- und Tastaturvorgänge"
    ''' <summary>
    ''' The event is marked handled so the scroll viewer does not scroll. Only the sign of Delta is
    ''' used, so each wheel event changes the zoom by exactly one step, whatever its magnitude.
    ''' </summary>
    Private Sub InteractionScrollViewer_PreviewMouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs)
        e.Handled = True
        _editorCanvas.Zoom += MOUSEWHEELSTEP * System.Math.Sign(e.Delta)
    End Sub
    Private Sub InteractionScrollViewer_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Converts the pointer to net units. For example, a pointer at x=100 in the viewport, a
        ' horizontal offset of 300 and zoom 0.5 give x = (100 + 300) / 0.5 = 800.
        Dim pt As Point = New Point((e.GetPosition(InteractionScrollViewer).X + InteractionScrollViewer.HorizontalOffset) / _editorCanvas.Zoom, (e.GetPosition(InteractionScrollViewer).Y + InteractionScrollViewer.VerticalOffset) / _editorCanvas.Zoom)
        ' The viewport excludes the scroll bars, so clicks on them do not start editor actions.
        Dim Visible As Rect = New Rect(0.0, 0.0, InteractionScrollViewer.ViewportWidth, InteractionScrollViewer.ViewportHeight)
        If _net IsNot Nothing Then
            If Visible.Contains(e.GetPosition(InteractionScrollViewer)) Then
                ' Freezes the canvas size until mouse up, so redraws triggered by this click do
                ' not change the scroll range.
                _editorCanvas.KeepSize = True

                _leftMouseButtonDownPosition = e.GetPosition(Me)
                _leftMouseButtonPressed = (e.LeftButton = System.Windows.Input.MouseButtonState.Pressed)
                ' Holding Space starts panning. Capturing the mouse keeps move events coming when
                ' the pointer leaves the viewport, and MouseMove scrolls by each movement.
                If Keyboard.IsKeyDown(Key.Space) Then
                    InteractionScrollViewer.CaptureMouse()
                    Return
                End If

                Dim objekt As clsObjekt = Nothing
                Dim position As Short
                Dim objektGetroffen As Boolean = False
                ' Print-area mode skips the object hit test, so objekt stays Nothing there and
                ' rectangle selection can start anywhere.
                If EditorModus <> EditorModus.Druckbereich Then
                    objektGetroffen = _net.NetzBefehle.GetObjekt(CInt(pt.X), CInt(pt.Y), objekt, position)
                    If Not objektGetroffen Then objekt = Nothing
                End If

                If EditorModus = EditorModus.Druckbereich Then
                    If e.ChangedButton = MouseButton.Left Then
                        ' When GetNextDruckbereichFor returns True for the click point, listeners
                        ' are notified and the net is redrawn; otherwise the selected print area
                        ' is reset.
                        If _net.Druckbereiche.HasDruckbereiche Then
                            If _net.Druckbereiche.GetNextDruckbereichFor(pt) = True Then
                                RaiseEvent SelectionClicked()
                                Net.NetzBefehle.EventNetzNeuzeichnen()
                            Else
                                Net.Druckbereiche.ResetSelectedBereich()
                            End If
                        End If
                    End If
                End If

                ' A right click on an object keeps the current selection, so the context menu
                ' opened below works on it. Any other click runs the selection logic.
                If e.ChangedButton <> MouseButton.Right OrElse objekt Is Nothing Then

                    If Not (_prepareForRectSelection OrElse _isSelectingRect) Then
                        If EditorModus = EditorModus.Bearbeitung Then
                            ResetSelection(EditorModus)
                            MarkObjectEditMode(pt.X, pt.Y)
                        ElseIf EditorModus = EditorModus.Auswahl Then
                            ' With Ctrl held, the click adds to the existing selection instead of
                            ' replacing it.
                            If Not (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl)) Then
                                ResetSelection(EditorModus)
                            End If
                            Net.NetzBefehle.SelectObjectsAt(pt)
                            Net.NetzBefehle.EventNetzNeuzeichnen()
                        End If
                    End If
                End If

                If e.ChangedButton = MouseButton.Left Then
                    ' Both operands of And are evaluated. A drag is only prepared when the net
                    ' reports a valid edit-mode selection after the marking above.
                    If Net.NetzBefehle.IsSelectedObjectEditModeValid And EditorModus = EditorModus.Bearbeitung Then
                        _prepareForDragging = True 'Dragging wird erst aktiv, wenn die Maus bewegt wird
                        _initialDragPosition = pt
                        ' Capture makes sure that MouseMove and MouseUp arrive even if the pointer
                        ' leaves the viewport during the drag.
                        InteractionScrollViewer.CaptureMouse()
                    ElseIf CanSelectRect AndAlso objekt Is Nothing Then 'Rahmen
                        CancelRectSelection()
                        _prepareForRectSelection = True
                        ' The start point is computed from the position relative to this control
                        ' recorded above, converted with the same offset-and-zoom formula as pt.
                        _ptRectSelectionStart = New Point((_leftMouseButtonDownPosition.X + InteractionScrollViewer.HorizontalOffset) / _editorCanvas.Zoom, (_leftMouseButtonDownPosition.Y + InteractionScrollViewer.VerticalOffset) / _editorCanvas.Zoom)
                        InteractionScrollViewer.CaptureMouse()
                    End If
                ElseIf e.ChangedButton = MouseButton.Right Then
                    'Kontextmenu anzeigen, falls definiert
                    'http://msdn.microsoft.com/en-US/library/ms754010.aspx

                    InteractionScrollViewer.ReleaseMouseCapture() 'otherwise allowsTransparency popup doesn't work
                    Dim menu As ContextMenu = Nothing
                    If ContextMenuProvider IsNot Nothing Then
                        menu = ContextMenuProvider.Invoke(Me)
                    End If
                    If menu IsNot Nothing Then
                        menu.PlacementTarget = _editorCanvas
                        menu.IsOpen = True
                    End If

                    ' Marks the right click as handled so it does not trigger further handling up
                    ' the tree.
                    e.Handled = True
                End If

            End If
        End If
    End Sub
    Private Sub InteractionScrollViewer_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If _net IsNot Nothing Then
            Dim Visible As Rect = New Rect(0.0, 0.0, InteractionScrollViewer.ViewportWidth, InteractionScrollViewer.ViewportHeight)
            If Visible.Contains(e.GetPosition(InteractionScrollViewer)) Then

                If EditorModus = EditorModus.Bearbeitung AndAlso e.LeftButton = MouseButtonState.Pressed Then
                    ' GetPosition relative to the canvas already includes its scale transform, so
                    ' these coordinates are in net units, like pt in the other handlers.
                    If _net.NetzBefehle.ObjektMarkieren(e.GetPosition(_editorCanvas).X, e.GetPosition(_editorCanvas).Y) Then
                        _net.NetzBefehle.DoubleClick_Bearbeiten(e.GetPosition(_editorCanvas).X, e.GetPosition(_editorCanvas).Y)
                    End If
                Else
                    If DoubleClickHandler IsNot Nothing Then
                        DoubleClickHandler.Invoke(Me, e)
                    End If
                End If
            End If
            ' After a double click, the pressed state and cursor are reset so the following mouse
            ' moves do not continue a click operation.
            _leftMouseButtonPressed = False
            InteractionScrollViewer.Cursor = Cursors.Arrow
        End If
    End Sub
    Private Sub InteractionScrollViewer_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Lifts the size freeze set in MouseDown, even when no net is attached.
        _editorCanvas.KeepSize = False
        If _net IsNot Nothing Then

            Dim pt As Point = New Point((e.GetPosition(InteractionScrollViewer).X + InteractionScrollViewer.HorizontalOffset) / _editorCanvas.Zoom, (e.GetPosition(InteractionScrollViewer).Y + InteractionScrollViewer.VerticalOffset) / _editorCanvas.Zoom)
            Dim Visible As Rect = New Rect(0.0, 0.0, InteractionScrollViewer.ViewportWidth, InteractionScrollViewer.ViewportHeight)

            _leftMouseButtonPressed = False

            If IsDragging Then
                ' Ending the drag first clears the drag previews and the pending flag, then the
                ' net inserts the operand at the release point.
                IsDragging = False
                _net.NetzBefehle.Drag_and_Drop_ObjektEinfuegen(pt.X, pt.Y)
                ResetSelection(EditorModus.Bearbeitung)
            End If

            If _isSelectingRect Then
                ' Normalizes a rectangle that may have been dragged in any direction. For example,
                ' start (200, 150) and release (120, 180) give x = 200 - 80 = 120, y = 150, width
                ' 80, height 30.
                Dim selectionRect As Rect = New Rect(_ptRectSelectionStart.X + If(((pt.X - _ptRectSelectionStart.X) >= 0), 0, pt.X - _ptRectSelectionStart.X), _ptRectSelectionStart.Y + If(((pt.Y - _ptRectSelectionStart.Y) >= 0), 0, pt.Y - _ptRectSelectionStart.Y), Math.Abs(pt.X - _ptRectSelectionStart.X), Math.Abs(pt.Y - _ptRectSelectionStart.Y))
                _net.NetzBefehle.SelectObjectRectangle(selectionRect)
                _isSelectingRect = False
            Else
                If Visible.Contains(e.GetPosition(InteractionScrollViewer)) Then
                    If SingleClickHandler IsNot Nothing Then
                        SingleClickHandler.Invoke(Me, e)
                    End If
                End If

            End If

            ' Runs after every release, so a rectangle that never passed the threshold is
            ' discarded too.
            CancelRectSelection()

            _editorCanvas.RemoveChild(_operantBorder)
      
            ' Releasing capture also raises LostMouseCapture, which clears the pending drag state
            ' once more.
            InteractionScrollViewer.ReleaseMouseCapture()
            InteractionScrollViewer.Cursor = Cursors.Arrow

            ' Only releases inside the viewport are marked handled, so scroll bar interaction
            ' keeps its default behavior.
            If Visible.Contains(e.GetPosition(InteractionScrollViewer)) Then
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs whenever capture ends, including the release in MouseUp. A pending drag or rectangle
    ''' selection that has lost its capture is abandoned.
    ''' </summary>
    Private Sub InteractionScrollViewer_LostMouseCapture(sender As Object, e As System.Windows.Input.MouseEventArgs)
        InteractionScrollViewer.Cursor = Cursors.Arrow

        _prepareForDragging = False
        CancelRectSelection()
    End Sub
    Private Sub InteractionScrollViewer_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
        Dim pt As Point = New Point((e.GetPosition(InteractionScrollViewer).X + InteractionScrollViewer.HorizontalOffset) / _editorCanvas.Zoom, (e.GetPosition(InteractionScrollViewer).Y + InteractionScrollViewer.VerticalOffset) / _editorCanvas.Zoom)
        ' Screen-pixel delta from the previous move, positive when the mouse moves left or up.
        ' Panning adds it to the scroll offset, so the content follows the pointer.
        Dim offset As Point = New Point(_leftMouseButtonDownPosition.X - e.GetPosition(Me).X, _leftMouseButtonDownPosition.Y - e.GetPosition(Me).Y)

        If _net IsNot Nothing Then
            ' The CursorLocked cursor marks a drag that the net refused. While it is shown, all
            ' move handling is suspended until a mouse up, double click or Space release restores
            ' the arrow.
            If InteractionScrollViewer.Cursor IsNot CType(Resources("CursorLocked"), TextBlock).Cursor Then
                If _leftMouseButtonPressed And Not IsDragging Then
                    If _prepareForDragging Then
                        Dim v As New Vector(pt.X - _initialDragPosition.X, pt.Y - _initialDragPosition.Y)
                        ' At zoom 0.5, the 10-pixel threshold becomes 20 net units, because pt is
                        ' measured in net units.
                        If v.Length > ((MOUSEDRAGDELTA) / Zoom) Then 'Dragging erst aktivieren, wenn ein gewisser Threshold überschritten wurde

                            Dim dragPos As Point = _initialDragPosition

                            ' Only Ctrl on its own copies. Any other modifier combination, such as
                            ' Ctrl+Shift, cuts.
                            If System.Windows.Input.Keyboard.Modifiers <> ModifierKeys.Control Then
                                IsDragging = _net.NetzBefehle.Drag_and_Drop_Ausschneiden(CInt(dragPos.X), CInt(dragPos.Y), DragVisuals)
                                _dragCopy = False
                            Else
                                IsDragging = _net.NetzBefehle.Drag_and_Drop_Kopieren(CInt(dragPos.X), CInt(dragPos.Y), DragVisuals)
                                _dragCopy = True
                            End If
                            'Ausrichten des Operanden auf die Maus zum Zeitpunkt des Drag Starts
                            _initialDragPosition.X = pt.X - dragPos.X
                            _initialDragPosition.Y = pt.Y - dragPos.Y
                            ' A refused drag has already cleared _prepareForDragging through the
                            ' IsDragging setter, so no retry happens until the next mouse down.
                            If IsDragging = False Then
                                InteractionScrollViewer.Cursor = CType(Resources("CursorLocked"), TextBlock).Cursor

                            End If

                        End If
                    Else
                        If InteractionScrollViewer.Cursor IsNot CType(Resources("CursorLocked"), TextBlock).Cursor Then
                            If System.Windows.Input.Keyboard.IsKeyDown(System.Windows.Input.Key.Space) Then
                                InteractionScrollViewer.Cursor = Cursors.ScrollAll
                                InteractionScrollViewer.ScrollToHorizontalOffset(InteractionScrollViewer.HorizontalOffset + offset.X)
                                InteractionScrollViewer.ScrollToVerticalOffset(InteractionScrollViewer.VerticalOffset + offset.Y)
                            Else
                                If _prepareForRectSelection = True Then
                                    Dim delta As Double = (pt - _ptRectSelectionStart).Length

                                    ' Until the pointer passes the threshold, the press still
                                    ' counts as a plain click, and MouseUp reports it to
                                    ' SingleClickHandler.
                                    If Math.Abs(delta) > ((MOUSEDRAGDELTA) / Zoom) Then

                                        _prepareForRectSelection = False
                                        _isSelectingRect = True
                                    End If
                                ElseIf _isSelectingRect Then
                                    ' The rubber band is rebuilt on every move: the old visual is
                                    ' removed and a new one is drawn for the normalized rectangle.
                                    If _selectionRectangle IsNot Nothing Then
                                        _editorCanvas.RemoveChild(_selectionRectangle)
                                    End If

                                    Dim ptX As Double = _ptRectSelectionStart.X + If(((pt.X - _ptRectSelectionStart.X) >= 0), 0, pt.X - _ptRectSelectionStart.X)
                                    Dim ptY As Double = _ptRectSelectionStart.Y + If(((pt.Y - _ptRectSelectionStart.Y) >= 0), 0, pt.Y - _ptRectSelectionStart.Y)

                                    Dim selectionRect As Rect = New Rect(ptX, ptY, Math.Abs(pt.X - _ptRectSelectionStart.X), Math.Abs(pt.Y - _ptRectSelectionStart.Y))

                                    ' Print-area mode draws the band in the net's print-area
                                    ' color; other modes use the selection-rectangle symbol for
                                    ' the current mode.
                                    If EditorModus = EditorModus.Druckbereich Then
                                        _selectionRectangle = Druckbereich.DrawPrintRect(selectionRect, True, "", Net.Druckbereiche.Farbe)
                                    Else
                                        _selectionRectangle = clsSymbole.DrawAuswahlRechteck(EditorModus, False, selectionRect)
                                    End If

                                    If _selectionRectangle IsNot Nothing Then
                                        _editorCanvas.AddChild(_selectionRectangle)
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf _leftMouseButtonPressed And IsDragging Then
                    ' The pixel delta is divided by Zoom to give the net-unit distance the
                    ' previews must move.
                    onObjektDragMove(pt, New Point(offset.X / Zoom, offset.Y / Zoom))
                End If

                ' Refreshes the info list for the object under the pointer on every move, unless
                ' the locked cursor has suspended move handling.
                updateObjektInfo(pt)
                
                _leftMouseButtonDownPosition = e.GetPosition(Me)
            End If
        End If
    End Sub
    Private Sub InteractionScrollViewer_Drop(sender As Object, e As System.Windows.DragEventArgs)

        Dim pt As Point = New Point((e.GetPosition(InteractionScrollViewer).X + InteractionScrollViewer.HorizontalOffset) / _editorCanvas.Zoom, (e.GetPosition(InteractionScrollViewer).Y + InteractionScrollViewer.VerticalOffset) / _editorCanvas.Zoom)

        If _net IsNot Nothing Then
            Dim classId As Integer
            ' Only text that parses as an integer is accepted, as a class id. Any other drop
            ' payload is ignored.
            If Integer.TryParse(CStr(e.Data.GetData(DataFormats.Text)), classId) Then
                _net.NetzBefehle.Drag_and_Drop_ElementNeu(CInt(pt.X), CInt(pt.Y), CType(classId, clsDef.enmClassID))
                ' If the net has an edit-mode selection after the insert, that object is marked at
                ' its own position, which also raises SelectedItemChangedEditMode.
                If _net IsNot Nothing AndAlso _net.NetzBefehle.SelectedObjectEditMode IsNot Nothing Then
                    Dim x, y As Int32
                    _net.NetzBefehle.SelectedObjectEditMode.Get_Position(x, y)
                    MarkObjectEditMode(x, y)
                End If
            End If
        End If
    End Sub
#End Region

#Region "Tastaturbefehle"

    Public Sub InteractionScrollViewer_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If _net IsNot Nothing Then
            Select Case e.Key
                Case Input.Key.W

                ' Only changes the cursor. MouseDown and MouseMove check the Space key themselves
                ' to pan.
                Case Input.Key.Space 'Scroll Modus
                    If Not IsDragging Then 'Scroll modus überspringen, wenn Objekt gedraggt wird
                        InteractionScrollViewer.Cursor = Cursors.ScrollAll
                    End If

                ' In edit mode, Delete runs the cut command. In print-area mode, the control-level
                ' KeyDown handler deletes print areas instead.
                Case Input.Key.Delete
                    If EditorModus = EditorModus.Bearbeitung Then
                        If _net.NetzBefehle.Ausschneiden.CanExecute(Nothing) Then
                            _net.NetzBefehle.Ausschneiden.Execute(Nothing)
                        End If
                    End If

                ' Goes through the Zoom property, so the canvas range check applies as it does for
                ' the mouse wheel.
                Case Input.Key.Add, Input.Key.OemPlus
                    Zoom += MOUSEWHEELSTEP

                Case Input.Key.Subtract, Input.Key.OemMinus
                    Zoom -= MOUSEWHEELSTEP

                Case Input.Key.C
                    ' Modifiers must equal Control exactly, so Ctrl+Shift+C and similar
                    ' combinations are ignored. The same rule applies to the other Ctrl shortcuts
                    ' below.
                    If System.Windows.Input.Keyboard.Modifiers = System.Windows.Input.ModifierKeys.Control Then
                        If EditorModus = EditorModus.Bearbeitung Then
                            If _net.NetzBefehle.Kopieren.CanExecute(Nothing) Then
                                _net.NetzBefehle.Kopieren.Execute(Nothing)
                            End If
                        End If
                    End If
                Case Input.Key.V
                    If System.Windows.Input.Keyboard.Modifiers = System.Windows.Input.ModifierKeys.Control Then
                        If EditorModus = EditorModus.Bearbeitung Then
                            If _net.NetzBefehle.EinfuegenK.CanExecute(Nothing) Then
                                ' The paste command gets the shared clipboard object from
                                ' clsNetzBearbeiten as its parameter.
                                _net.NetzBefehle.EinfuegenK.Execute(clsNetzBearbeiten.Zwischenablage)
                            End If
                        End If
                    End If
                Case Input.Key.Z
                    If System.Windows.Input.Keyboard.Modifiers = System.Windows.Input.ModifierKeys.Control Then
                        If EditorModus = EditorModus.Bearbeitung Then
                            If _net.NetzBefehle.Rueckgaengig.CanExecute(Nothing) Then
                                _net.NetzBefehle.Rueckgaengig.Execute(Nothing)
                            End If
                        End If
                    End If
                Case Input.Key.Y
                    If System.Windows.Input.Keyboard.Modifiers = System.Windows.Input.ModifierKeys.Control Then
                        If EditorModus = EditorModus.Bearbeitung Then
                            If _net.NetzBefehle.Wiederholen.CanExecute(Nothing) Then
                                _net.NetzBefehle.Wiederholen.Execute(Nothing)
                            End If
                        End If
                    End If
                Case Input.Key.D0
                    If System.Windows.Input.Keyboard.Modifiers = System.Windows.Input.ModifierKeys.Control Then
                        Zoom = EditorCanvas.INITIALZOOMFACTOR
                    End If

                Case Input.Key.X
                    If System.Windows.Input.Keyboard.Modifiers = System.Windows.Input.ModifierKeys.Control Then
                        If EditorModus = EditorModus.Bearbeitung Then
                            If _net.NetzBefehle.Ausschneiden.CanExecute(Nothing) Then
                                _net.NetzBefehle.Ausschneiden.Execute(Nothing)
                            End If
                        End If
                    End If
                Case Input.Key.L
                    If System.Windows.Input.Keyboard.Modifiers = System.Windows.Input.ModifierKeys.Control Then 'Log all Connections to output
                        If _net.NetzBefehle.WriteLogFile.CanExecute(Nothing) Then
                            _net.NetzBefehle.WriteLogFile.Execute(Nothing)
                        End If
                    End If
            End Select
        End If
    End Sub
    Private Sub InteractionScrollViewer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If _net IsNot Nothing Then
            ' Releasing Space restores the arrow, which also lifts a locked cursor left by a
            ' refused drag. The cursor is kept while a drag is running.
            If e.Key = Input.Key.Space And Not IsDragging Then
                InteractionScrollViewer.Cursor = Cursors.Arrow
            End If
        End If
    End Sub

    Private Sub UserControl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Forwards keyboard focus to the scroll viewer, so the shortcuts handled there receive key
        ' input.
        FocusManager.SetFocusedElement(Me, InteractionScrollViewer)
    End Sub

    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        'wichtig für Tastatureingaben in anderen Controls (z.B. Textbox)!
        _leftMouseButtonPressed = False
        _isSelectingRect = False
    End Sub

#End Region


    ''' <summary>
    ''' Raises the outward event first, then asks the net to redraw, which reaches NetzZeichnen
    ''' through the NetzNeuzeichnen subscription.
    ''' </summary>
    Private Sub NetzBearbeiten_ObjectSelectionChanged()
        RaiseEvent ObjectSelectionChanged()
        Net.NetzBefehle.EventNetzNeuzeichnen()
    End Sub

    ''' <summary>
    ''' Applies only in print-area mode: Delete runs the print-area delete command when it can
    ''' execute.
    ''' </summary>
    Private Sub EditorControl_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case EditorModus
            Case EditorModus.Druckbereich
                Select Case e.Key
                    Case Key.Delete
                        If Net.Druckbereiche.cmdLoeschen.CanExecute(Nothing) Then
                            Net.Druckbereiche.cmdLoeschen.Execute(Nothing)
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Asks the net for info lines about the point and reloads the bound list only when the hit
    ''' object or position changes, so moving inside one object causes no rebuild. When no object is
    ''' hit, the list is cleared. The list is always padded with blank rows to at least 16 entries;
    ''' for example, 5 info lines get 11 blank rows.
    ''' </summary>
    Private Sub updateObjektInfo(posInNetz As Point)
        Dim infoZeile(0) As clsDef.stcInfoZeile
        Dim objekt As clsObjekt
        Dim position As Short

        If _fetchObjectInfo = True AndAlso _net IsNot Nothing Then
            _net.NetzBefehle.StatusInfo(posInNetz.X, posInNetz.Y, infoZeile, objekt, position)
            If objekt IsNot _lastInfoObject OrElse position <> _lastPos Then
                _lastInfoObject = objekt
                _lastPos = position
                ObjectInfo.Clear()

                If objekt IsNot Nothing Then
                    For Each z In infoZeile
                        ObjectInfo.Add(New clsGridViewInfoItem(z.Name, z.Wert, z.Farbe))
                    Next

                End If

            End If

        Else
            ObjectInfo.Clear()

        End If
        ' The loop bound 11 + 4 pads up to index 15. When the list already has 16 or more rows,
        ' the loop adds nothing.
        For i = _objectInfo.Count To 11 + 4
            _objectInfo.Add(New clsGridViewInfoItem("", ""))
        Next
    End Sub

    ''' <summary>
    ''' insertPosition is in viewport pixels. Without a net, the position is reported as verboten, so
    ''' callers treat it as not insertable.
    ''' </summary>
    Public Function ValidateInsertPosition(ClassID As clsDef.enmClassID, insertPosition As Point, ByRef insertRect As Rect) As clsNetzBearbeiten.enmStatusPosition
        ' Applies the same viewport-to-net conversion as the mouse handlers before asking the net.
        ' The net also fills insertRect.
        Dim pt As Point = New Point((insertPosition.X + InteractionScrollViewer.HorizontalOffset) / Zoom, (insertPosition.Y + InteractionScrollViewer.VerticalOffset) / Zoom)

        If _net Is Nothing Then
            Return clsNetzBearbeiten.enmStatusPosition.verboten
        Else
            Return _net.NetzBefehle.NeuStatusPosition(CInt(pt.X), CInt(pt.Y), ClassID, insertRect)
        End If
    End Function

    ''' <summary>
    ''' ObjektMarkieren returns a Boolean that is not checked here, so SelectedItemChangedEditMode
    ''' is raised after every marking attempt while a net is set.
    ''' </summary>
    Private Sub MarkObjectEditMode(dx As Double, dy As Double)
        If _net IsNot Nothing Then
            _net.NetzBefehle.ObjektMarkieren(dx, dy) 'abhängig vom Editormodus, zeigt NotifyPropChange und damit OBjektinfo

            RaiseEvent SelectedItemChangedEditMode()
        End If
    End Sub

    ''' <summary>
    ''' Builds a square of ElementBreite100 from the object's position and grows it by Inflate on
    ''' every side. For example, an object at (1000, 500) with Inflate 100 gives a rectangle
    ''' starting at (900, 400). The enclosing scroll viewer then brings that area into view.
    ''' </summary>
    Public Sub ScrollInto(Objekt As clsObjekt, Optional Inflate As Integer = 100)
        Dim x As Int32
        Dim y As Int32
        Objekt.Get_Position(x, y)

        Dim area = New Rect(New Point(x, y), New Point(x + Anwendung.ElementBreite100, y + Anwendung.ElementBreite100))
        area.Inflate(Inflate, Inflate)
        _editorCanvas.BringIntoView(area)
    End Sub

#Region "NetzZeichnen"
    ''' <summary>
    ''' Print-area visuals currently on the canvas. They are tracked so the next redraw can remove
    ''' them.
    ''' </summary>
    Private _druckbereicheVisuals As New List(Of DrawingVisual)

    Public Sub NetzZeichnen()
        If _net IsNot Nothing Then
            'Neue Visuals bestimmen
            Dim netzVisuals As List(Of Netzeditor.clsNetzZeichnen.clsNetzVisual)
            ' DrawNet fills netzVisuals with the visuals for the whole object tree and their
            ' positions.
            _net.NetzZeichnen.DrawNet(_net.ObjectRoot, netzVisuals)

            'Zeichnen
            Dim DrawingVisuals As New List(Of DrawingVisual)
            For Each v As Netzeditor.clsNetzZeichnen.clsNetzVisual In netzVisuals
                Dim vs As System.Windows.Media.DrawingVisual = v.Visual
                ' Each visual is wrapped in a TransformGroup whose first child is a
                ' TranslateTransform. The canvas size calculation depends on this shape.
                Dim transform As New System.Windows.Media.TransformGroup
                transform.Children.Add(New System.Windows.Media.TranslateTransform(v.X, v.Y))
                vs.Transform = transform
                DrawingVisuals.Add(vs)
            Next
            ' Replacing the drawing also drops every overlay added through AddChild, so print
            ' areas have to be added again below.
            _editorCanvas.DrawingVisuals = DrawingVisuals

            'Druckbereiche
            For Each v As DrawingVisual In _druckbereicheVisuals
                _editorCanvas.RemoveChild(v)
            Next
            _druckbereicheVisuals.Clear()

            ' Print areas are shown only in print-area mode. In any other mode they stay off the
            ' canvas after a redraw.
            If EditorModus = EditorModus.Druckbereich Then
                'Neue Druckbereiche hinzufügen
                For Each bereich In _net.Druckbereiche.Druckbereiche
                    _editorCanvas.AddChild(bereich.Visual)
                    _druckbereicheVisuals.Add(bereich.Visual)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The flag from the net's redraw event is ignored; every redraw rebuilds all visuals.
    ''' </summary>
    Private Sub Update(CreateVisuals As Boolean)
        NetzZeichnen()
    End Sub

    Private Sub Messen(verteilung As clsObjekt.IStrom)
        Try
            ' Opens the measurement dialog modally, owned by the nearest parent window. Any
            ' exception while creating or showing it is caught and dropped.
            Dim dlg As dlgMessen = New dlgMessen With {.Verteilung = verteilung, .Owner = GetParentWindow()}
            dlg.ShowDialog()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handles only parameters that are clsObjekt. For any other type, ok keeps the value the
    ''' caller passed in.
    ''' </summary>
    Private Sub EditObject(ParamObjekt As clsDef.IParam, ByRef ok As Boolean)
        If TypeOf (ParamObjekt) Is clsObjekt Then
            Dim objekt As clsObjekt = DirectCast(ParamObjekt, clsObjekt)
            ok = EditObject(objekt, GetParentWindow, _net)
        End If
    End Sub


    ''' <summary>
    ''' Chooses the editing dialog by the object's class id and shows it modally. Class ids not
    ''' listed leave the result False. On a confirmed dialog, the net is flagged as changed and
    ''' redrawn. Returns False without showing anything when neither the argument nor the object
    ''' provides a net.
    ''' </summary>
    Public Shared Function EditObject(ByVal obj As clsObjekt, ByVal owner As Window, Optional ByVal netz As clsNetz = Nothing) As Boolean
        'Falls kein Netz angegeben, netz des Objektes verwenden
        If netz Is Nothing Then
            netz = obj.Netz
        End If
        If netz Is Nothing Then Return False

        Dim result As Boolean = False


        Select Case obj.ClassID()
            Case clsDef.enmClassID.Klemme
                result = (New dlgKlemme With {.Klemme = obj, .Owner = owner}).ShowDialog.Value
            Case clsDef.enmClassID.Kommentar
                result = (New dlgKommentar With {.Kommentar = obj, .Owner = owner}).ShowDialog.Value
            Case clsDef.enmClassID.Leitung
                result = (New dlgLeitung With {.Netz = netz, .Leitung = obj, .Owner = owner}).ShowDialog.Value
            Case clsDef.enmClassID.Motorschutz
                result = (New dlgMotorschutz With {.Motorschutz = obj, .Owner = owner}).ShowDialog.Value
            Case clsDef.enmClassID.Netzeinspeisung
                result = (New dlgNetzeinspeisung With {.Netzeinspeisung = obj, .Netz = netz, .Owner = owner}).ShowDialog.Value
            Case clsDef.enmClassID.Schalter_Normal
                result = (New dlgSchalter With {.Schalter = obj, .Owner = owner}).ShowDialog.Value
            Case clsDef.enmClassID.Sicherung_HAK, clsDef.enmClassID.Sicherung_F, _
                 clsDef.enmClassID.Sicherung_FLT, clsDef.enmClassID.Sicherung_LS, _
                 clsDef.enmClassID.Sicherung_FI, clsDef.enmClassID.Sicherung_SHLS, clsDef.enmClassID.Sicherung_LSFI
                result = (New dlgSicherung With {.Sicherung = obj, .Owner = owner}).ShowDialog.Value
            Case clsDef.enmClassID.Verbraucher
                result = (New dlgVerbraucher With {.Verbraucher = obj, .Owner = owner, .Netz = netz}).ShowDialog.Value
            Case clsDef.enmClassID.Verteilung
                ' The distribution dialog also receives the net's current reference position as
                ' its terminal.
                result = (New dlgVerteilung With {.Verteilung = obj, .Klemme = netz.NetzBefehle.BezugsPosition, .Owner = owner}).ShowDialog.Value
            Case clsDef.enmClassID.Zaehler
                result = (New dlgZaehler With {.Zaehler = obj, .Owner = owner}).ShowDialog.Value
            Case clsDef.enmClassID.Leistungsschalter
                result = (New dlgleistungsschalter With {.Leistungsschalter = obj, .Owner = owner}).ShowDialog.Value
            Case clsDef.enmClassID.Baustromverteiler
                result = (New dlgBaustromverteiler With {.Baustromverteiler = obj, .Owner = owner}).ShowDialog.Value
        End Select

        ' Only a True dialog result marks the net changed and triggers a redraw. False or a
        ' cancelled dialog leaves the net untouched.
        If result Then
            netz.NetzBefehle.Changed = True
            netz.NetzBefehle.EventNetzNeuzeichnen()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Walks up the logical tree from this control to the first Window, or Nothing when there is
    ''' none.
    ''' </summary>
    Private Function GetParentWindow() As Window
        Dim current As System.Windows.DependencyObject = Me

        Do
            current = System.Windows.LogicalTreeHelper.GetParent(current)
        Loop While current IsNot Nothing AndAlso Not TypeOf current Is System.Windows.Window

        Return current
    End Function
#End Region

    ''' <summary>
    ''' Clears any rubber band first, then asks the net to unselect all objects for the given mode.
    ''' </summary>
    Public Sub ResetSelection(modus As EditorModus)
        CancelRectSelection()
        If Net IsNot Nothing Then
            Net.NetzBefehle.UnselectAllObjects(modus, True)
        End If
    End Sub

    ''' <summary>
    ''' Scrolls back to the origin, restores the initial zoom and resets the stored mouse position,
    ''' so the next move delta starts from a fresh point.
    ''' </summary>
    Public Sub Reset()
        InteractionScrollViewer.ScrollToHorizontalOffset(0)
        InteractionScrollViewer.ScrollToVerticalOffset(0)
        Zoom = EditorCanvas.INITIALZOOMFACTOR
        _leftMouseButtonDownPosition = New Point()
    End Sub

    ''' <summary>
    ''' Removes the rubber-band visual and clears both selection stages. It is called before a new
    ''' rectangle starts, on mouse up and when capture is lost.
    ''' </summary>
    Private Sub CancelRectSelection()
        If _selectionRectangle IsNot Nothing Then
            _editorCanvas.RemoveChild(_selectionRectangle)
            _selectionRectangle = Nothing
        End If
        _ptRectSelectionStart = New Point()
        _prepareForRectSelection = False
        _isSelectingRect = False
    End Sub

    ''' <summary>
    ''' Set on left mouse down in edit mode. It stays True until the first drag move, a refused drag
    ''' or a capture loss, and marks the first move that still needs the alignment offset.
    ''' </summary>
    Private _prepareForDragging As Boolean = False
    ''' <summary>
    ''' Chooses the copy cursor during the drag and records whether the drag was started as a copy.
    ''' </summary>
    Private _dragCopy As Boolean = False
    Private _dragObject As clsObjekt

    ''' <summary>
    ''' Moves every drag visual by the delta since the last move, then asks the net whether the
    ''' current point can take the operand. Only a free position (ok) gets the highlighted drop
    ''' border. For verboten and undefiniert the border stays removed.
    ''' </summary>
    Private Sub onObjektDragMove(posInNetz As Point, offset As Point)
        If _leftMouseButtonPressed And IsDragging Then

            'Operanden verschieben
            For Each v As DrawingVisual In _editorCanvas.DragVisuals

                ' Relies on the TransformGroup-with-TranslateTransform shape that the outer
                ' DragVisuals setter creates.
                Dim translation As TranslateTransform = DirectCast(DirectCast(v.Transform, TransformGroup).Children(0), TranslateTransform)

                'Translation relativ zur Mausposition zur Startposition
                translation.X -= offset.X
                translation.Y -= offset.Y
                If _prepareForDragging Then
                    'Für das erste Translate nach dem Beginn des Drag Vorgangs den VersatzX und Y übernehmen
                    translation.X += _initialDragPosition.X
                    translation.Y += _initialDragPosition.Y
                End If

            Next

            ' The drop border is removed on each move and rebuilt only when the new position is
            ' allowed.
            If _operantBorder IsNot Nothing Then
                _editorCanvas.RemoveChild(_operantBorder)
            End If


            Dim insertRect As Rect
            Select Case _net.NetzBefehle.Drag_and_Drop_StatusEinfuegen(posInNetz.X, posInNetz.Y, insertRect)
                Case clsNetzBearbeiten.enmStatusPosition.ok
                    If _dragCopy Then
                        InteractionScrollViewer.Cursor = CType(Resources("CursorDragAndDropCopy"), TextBlock).Cursor
                    Else
                        InteractionScrollViewer.Cursor = Cursors.Arrow
                    End If

                    _operantBorder = New DrawingVisual
                    Using dc As DrawingContext = _operantBorder.RenderOpen
                        ' A translucent blue fill (alpha 30) with a 1-pixel outline marks the
                        ' rectangle where the net would insert.
                        dc.DrawRoundedRectangle(New SolidColorBrush(Color.FromArgb(30, 0, 198, 255)), New Pen(New SolidColorBrush(Colors.RoyalBlue), 1), insertRect, 2, 2)
                    End Using
                    _editorCanvas.AddChild(_operantBorder)
                    _editorCanvas.InvalidateVisual()

                Case clsNetzBearbeiten.enmStatusPosition.verboten
                    InteractionScrollViewer.Cursor = Cursors.No

                Case clsNetzBearbeiten.enmStatusPosition.undefiniert
                    If _dragCopy Then
                        InteractionScrollViewer.Cursor = CType(Resources("CursorDragAndDropCopy"), TextBlock).Cursor
                    Else
                        InteractionScrollViewer.Cursor = Cursors.Arrow
                    End If

            End Select

            ' After the first move, the alignment offset in _initialDragPosition is no longer
            ' applied.
            _prepareForDragging = False

        End If
    End Sub
End Class
