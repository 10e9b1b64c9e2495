' A Canvas that shows a plan by hosting DrawingVisuals directly instead of child elements. Refresh
' rebuilds the children in layers: a cached raster of dots, an optional frame around AreaSize, the
' visuals from VisualProvider and, on top, those from VisualProviderDragging, which RefreshDragged
' can renew on its own. UpdateZoom turns ZoomFactor times InitialZoom and TopLeftOffset into the
' ZoomTrans scale, the TranslateTrans shift and the canvas size, and marks the raster stale
' because the dot radius depends on the zoom. Loaded runs UpdateZoom before the first Refresh, and
' each SizeChanged triggers another Refresh.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.ComponentModel

Public Class DrawArea
    Inherits Canvas
    Implements INotifyPropertyChanged


#Region "Properties"

    Public Const MOUSE_WHEEL_ZOOM_STEP As Double = 0.05
    Public Const MOUSE_DRAG_DELTA As Double = 2

    Private _initialZoom As Double = 1
    Public Property InitialZoom As Double
        Get
            Return _initialZoom
        End Get
        Set(value As Double)
            If _initialZoom <> value Then
                _initialZoom = value
                UpdateZoom()
                NotifyPropertyChanged("InitialZoom")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Effective scale: for example, ZoomFactor 1.5 with InitialZoom 2 gives 3.
    ''' </summary>
    Public ReadOnly Property ZoomFactorReal As Double
        Get
            Return _zoomFactor * InitialZoom
        End Get
    End Property

    Private _zoomFactor As Double = 1
    Public Property ZoomFactor As Double
        Get
            Return _zoomFactor
        End Get
        Set(value As Double)
            ' Clamps to the range 0.01 to 10 before comparing, so setting 25 while the value is
            ' already 10 changes nothing and raises no event.
            If value < 0.01 Then value = 0.01
            If value > 10 Then value = 10
            If value <> _zoomFactor Then
                _zoomFactor = value
                UpdateZoom()
                NotifyPropertyChanged("ZoomFactor")
                NotifyPropertyChanged("ZoomFactorReal")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plan extent in plan units; it sizes the frame, bounds the raster and, once scaled by the
    ''' zoom, sets the canvas size.
    ''' </summary>
    Private _areaSize As Size = New Size(1, 1) ' Verteilerplan Größe
    Public Property AreaSize As Size
        Get
            Return _areaSize
        End Get
        Set(value As Size)
            If value <> _areaSize Then
                _areaSize = value
                UpdateZoom()
                NotifyPropertyChanged("AreaSize")
            End If
        End Set
    End Property
    Private _minSize As New Size(1, 1)

    Private _showRasterPoints As Boolean = True
    Public Property ShowRasterPoints As Boolean
        Get
            Return _showRasterPoints
        End Get
        Set(value As Boolean)
            If value <> _showRasterPoints Then
                _showRasterPoints = value
                ' recreateRaster rebuilds only if the raster is already marked stale; Refresh then
                ' adds the raster visual or leaves it out.
                recreateRaster()
                Refresh()
                NotifyPropertyChanged("ShowRasterPoints")
            End If
        End Set
    End Property

    Private _showAreaFrame As Boolean = True
    Private _rasterOffset As Point = New Point(20, 20)
    Private _rasterInvalid As Boolean = True
    Private _IsAchsenVisible As Boolean = False
    Private _visualsRaster As New List(Of DrawingVisual)

    Public Property RasterOffset As Point
        Get
            Return _rasterOffset
        End Get
        Set(value As Point)
            If value <> _rasterOffset Then
                _rasterOffset = value
                ' Marks the raster stale first, because otherwise recreateRaster would keep the
                ' old dot spacing.
                _rasterInvalid = True
                recreateRaster()
                Refresh()
                NotifyPropertyChanged("RasterOffset")
            End If
        End Set
    End Property

    Public Property ShowAreaFrame As Boolean
        Get
            Return _showAreaFrame
        End Get
        Set(value As Boolean)
            If value <> _showAreaFrame Then
                _showAreaFrame = value
                Refresh()
                NotifyPropertyChanged("ShowAreaFrame")
            End If
        End Set
    End Property

    Public Property IsAchsenVisible As Boolean
        Get
            Return _IsAchsenVisible
        End Get
        Set(value As Boolean)
            If value <> _IsAchsenVisible Then
                _IsAchsenVisible = value
                Refresh()
                NotifyPropertyChanged("IsAchsenVisible")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both collections take this canvas as their parent, so adding a visual makes it a visual
    ''' child. The cached raster visual can be added again on each Refresh only because Clear
    ''' detaches it first.
    ''' </summary>
    Private _visuals As New VisualCollection(Me) ' Elemente, die auf DrawArea gezogen werden
    Private _visualsDragged As New VisualCollection(Me)

    ''' <summary>
    ''' Both providers are invoked on every Refresh or RefreshDragged; a null provider contributes
    ''' nothing.
    ''' </summary>
    Public VisualProvider As D_VisualProvider 'Function: List of Visuals (entspricht ObjekteZeichnen(dc))
    Public VisualProviderDragging As D_VisualProvider 'Function: List of Visuals to be moved (hier: Liste ausgewählter Objekte)

    ''' <summary>
    ''' Rebuilds all children from scratch; the order of the adds sets the drawing order, so later
    ''' layers paint over the raster and the frame.
    ''' </summary>
    Public Sub Refresh()
        _visuals.Clear()
        _visualsDragged.Clear()

        ' Hintergrundraster
        If ShowRasterPoints Then
            If _rasterInvalid Then recreateRaster()
            For Each d In _visualsRaster
                _visuals.Add(d)
            Next
        End If

        ' Grenzen des Planes darstellen
        If ShowAreaFrame Then
            Dim areaFrame = CreateAreaFrame()
            _visuals.Add(areaFrame)
        End If

        ' Ansichten aus Eigenschaft VisualProvider analog zu View-Repository

        If VisualProvider IsNot Nothing Then
            For Each visual In VisualProvider.Invoke
                _visuals.Add(visual)
            Next
        End If

        ' The dragged visuals are filled last, and GetVisualChild returns them after _visuals, so
        ' they draw on top.
        RefreshDragged()

    End Sub

    ''' <summary>
    ''' Can be called on its own during a drag to renew only the moving selection, without
    ''' rebuilding the raster, frame and provider visuals.
    ''' </summary>
    Public Sub RefreshDragged()
        _visualsDragged.Clear()

        If VisualProviderDragging IsNot Nothing Then
            For Each visual In VisualProviderDragging.Invoke
                _visualsDragged.Add(visual)
            Next
        End If

    End Sub

#End Region


    Public Delegate Sub D_ContextMenuProvider(o As Netzeditor.IVAP_Objekt)
    Public Delegate Function D_VisualProvider() As IList(Of DrawingVisual) ' clsZoom.D_VisualProvider

    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    ''' <summary>
    ''' Example: AreaSize 500 x 300, TopLeftOffset (40, 20) and ZoomFactorReal 2 give a canvas of
    ''' (500+40)*2 = 1080 by (300+20)*2 = 640. The raster is only marked stale here; it is redrawn
    ''' on the next Refresh, which a resulting size change triggers through SizeChanged.
    ''' </summary>
    Public Sub UpdateZoom()
        ZoomTrans.ScaleX = ZoomFactorReal
        ZoomTrans.ScaleY = ZoomFactorReal

        TranslateTrans.X = TopLeftOffset.X
        TranslateTrans.Y = TopLeftOffset.Y

        Dim maxSize As New Size(AreaSize.Width * ZoomFactorReal, AreaSize.Height * ZoomFactorReal)

        maxSize.Width += TopLeftOffset.X * ZoomFactorReal
        maxSize.Height += TopLeftOffset.Y * ZoomFactorReal
        _rasterInvalid = True

        Me.RenderSize = maxSize
        Me.Width = maxSize.Width
        Me.Height = maxSize.Height
    End Sub

    ''' <summary>
    ''' Draws all dots into one DrawingVisual. Dots start at RasterOffset and repeat at that step
    ''' while they stay at least 5 units inside the far edge: a width of 100 with step 20 gives x =
    ''' 20, 40, 60, 80. Both RasterOffset components must be positive for the loops to advance.
    ''' </summary>
    Private Sub recreateRaster()
        If _rasterInvalid Then
            _visualsRaster.Clear()

            Dim dv As New DrawingVisual
            Dim gv = dv.RenderOpen
            For y = RasterOffset.Y To AreaSize.Height - 5 Step RasterOffset.Y
                For x = RasterOffset.X To AreaSize.Width - 5 Step RasterOffset.X
                    ' The radius is divided by the real zoom so that, once scaled by
                    ' ZoomFactorReal, it comes back to 0.8; at zoom 2 it is 0.4 plan units.
                    Dim thickness As Double = 0.8 / ZoomFactorReal   ' 1/20mm
                    gv.DrawEllipse(Brushes.DarkGray, Nothing, New Point(x, y), thickness, thickness)
                Next
            Next
            gv.Close()
            _visualsRaster.Add(dv)
            _rasterInvalid = False
        End If
    End Sub

    ''' <summary>
    ''' Converts between the effective zoom and the user-facing ZoomFactor by dividing or
    ''' multiplying by InitialZoom; with InitialZoom 1.25, a real zoom of 2.5 is input 2.
    ''' </summary>
    Public Function GetInputZoom(realZoom As Double)
        Return realZoom / InitialZoom
    End Function

    Public Function GetRealZoom(inputZoom As Double)
        Return inputZoom * InitialZoom
    End Function

    ''' <summary>
    ''' Zoom that fits the plan's width: controlWidth 1000, TopLeftOffset.X 40, AreaSize.Width 480
    ''' and InitialZoom 1.25 give (1000-30-40)/480 = 1.9375 real, or 1.55 as input. An
    ''' AreaSize.Width of zero makes the Double division infinite.
    ''' </summary>
    Public Function GetInputZoomFullWidth(controlWidth As Double) As Double
        Dim realVisibleSize As Double = controlWidth - 30 - TopLeftOffset.X
        Return GetInputZoom(realVisibleSize / AreaSize.Width)
    End Function

    ''' <summary>
    ''' The same calculation along the height, using TopLeftOffset.Y and AreaSize.Height.
    ''' </summary>
    Public Function GetInputZoomFullHeight(controlHeight As Double) As Double
        Dim realVisibleSize As Double = controlHeight - 30 - TopLeftOffset.Y
        Return GetInputZoom(realVisibleSize / AreaSize.Height)
    End Function

#Region "WPF Visuals"

    ''' <summary>
    ''' Only the two collections count as children, so rendering and hit testing see just these
    ''' visuals, raster and frame included.
    ''' </summary>
    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return _visuals.Count + _visualsDragged.Count
        End Get
    End Property
    ''' <summary>
    ''' Indices below _visuals.Count address _visuals; higher ones are shifted into _visualsDragged.
    ''' With 5 base visuals and 2 dragged ones, index 6 returns dragged item 1.
    ''' </summary>
    Protected Overrides Function GetVisualChild(index As Integer) As System.Windows.Media.Visual
        If index < _visuals.Count Then
            Return _visuals.Item(index)
        Else
            Return _visualsDragged.Item(index - _visuals.Count)
        End If
    End Function

    ''' <summary>
    ''' Rebuilt on every Refresh rather than cached like the raster; the black rectangle with a pen
    ''' width of 1 spans from the origin to AreaSize.
    ''' </summary>
    Private Function CreateAreaFrame() As DrawingVisual
        Dim dv As New DrawingVisual
        Dim gv = dv.RenderOpen
        gv.DrawRectangle(Nothing, New Pen(Brushes.Black, 1),
                         New Rect(0, 0, AreaSize.Width, AreaSize.Height))
        gv.Close()
        Return dv
    End Function

#End Region

#Region "Implementierung INotifyPropertyChanged"

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region


    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

#Region "Absolute Position"

    ''' <summary>
    ''' Defaults to (0, 0). The registration has no change callback, so setting TopLeftOffset does
    ''' not rerun UpdateZoom; callers must call it for the transform and the size to follow.
    ''' </summary>
    Public Shared ReadOnly TopLeftOffsetProperty As DependencyProperty =
        DependencyProperty.Register("TopLeftOffset", GetType(Point),
                                    GetType(DrawArea),
                                    New FrameworkPropertyMetadata(New Point))

    ''' <summary>
    ''' Wird nicht direkt von XAML gebunden, da nur int-Properties mit Target-Element gebunden werden können.
    ''' Koordinaten links und oben der DrawArea relativ zum Konstruktwindow.
    ''' Wird gebunden an DrawArea-Properties:
    ''' - SizeGrip
    ''' - Thumb (Konstruktstartpunkt)
    ''' Eigenschaft:
    ''' RelativeSource={RelativeSource FindAncestor, AncestorType={x:Type Win:DrawArea}}
    ''' </summary>
    Public Property TopLeftOffset As Point
        Get
            Dim pt = GetValue(TopLeftOffsetProperty)
            ' Guards against a null value so the getter always yields a Point, which is (0, 0) in
            ' that case.
            If pt Is Nothing Then Return New Point

            Return DirectCast(pt, Point)
        End Get
        Set(value As Point)
            SetValue(TopLeftOffsetProperty, value)
        End Set
    End Property

    Private Sub DrawArea_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' UpdateZoom runs before Refresh so the transforms and the size are set when the first
        ' visuals are added; ClipToBounds is turned off so drawings beyond the canvas bounds stay
        ' visible.
        ClipToBounds = False
        UpdateZoom()
        Refresh()
    End Sub

    Private Sub DrawArea_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' Any size change, including one caused by UpdateZoom, rebuilds all visuals, and with them
        ' the stale raster.
        Refresh()
    End Sub

#End Region

End Class
