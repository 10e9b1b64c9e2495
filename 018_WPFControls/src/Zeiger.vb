' Draws a Komplex value as an arrow on its own Canvas: a shaft from Anchor toward the angle Winkel
' and a filled triangular head at distance Length. Each setter, and each change the base reports
' through ChangeEvent, calls update, which clears the canvas and rebuilds both paths. The arrow's
' on-screen size comes from Length, not from the magnitude kept by Komplex. Owners put MyCanvas
' into their own panel; the canvas object is created once and reused.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports SyviNor
Imports WPFKernel
''' <summary>
''' Erweitert den Eigenschaften von dem Komplex um die Eigenschaften das der Komplex als Zeiger gezeichnet wird
''' </summary>
Public Class Zeiger
    Inherits Komplex
    Private _canvas As New Canvas
    Private _ptAnker As New Point
    Private _length As Double = 30
    ''' <summary>
    ''' Width is half of the head's breadth and Height its length along the shaft, so the default 3
    ''' × 10 gives a head 6 px wide and 10 px long.
    ''' </summary>
    Private _sizeHead As New Size(3, 10)
    Private _stroke As New SolidColorBrush(Colors.Red)
    Private _thickness As Double = 1
    Private _dashArray As DoubleCollection = Nothing
    Public ReadOnly Property MyCanvas() As Canvas
        Get
            Return _canvas
        End Get
    End Property
    Public Property Length() As Double
        Get
            Return _length
        End Get
        Set(ByVal value As Double)
            ' Negative lengths are stored as their absolute value, e.g. −30 becomes 30.
            _length = Math.Abs(value)
            update()
        End Set
    End Property
    Public Property Anchor() As Point
        Get
            Return _ptAnker
        End Get
        Set(ByVal value As Point)
            _ptAnker = value
            update()
        End Set
    End Property
    Public Property SizeHead() As Size
        Get
            Return _sizeHead
        End Get
        Set(ByVal value As Size)
            _sizeHead = value
            update()
        End Set
    End Property
    Public Property Stroke() As SolidColorBrush
        Get
            Return _stroke
        End Get
        Set(ByVal value As SolidColorBrush)
            _stroke = value
            update()
        End Set
    End Property
    Public Property StrokeThickness() As Double
        Get
            Return _thickness
        End Get
        Set(ByVal value As Double)
            ' An unchanged thickness skips the redraw.
            If (value = _thickness) Then Exit Property
            _thickness = value
            update()
        End Set
    End Property

    ''' <summary>
    ''' Die Abwechselung zwischen Strich und Luecke wird angegeben
    ''' </summary>
    Public Property StrokeDashArray() As DoubleCollection
        Get
            Return clsDrawing.GetDashArrayClone(_dashArray)
        End Get
        Set(ByVal value As DoubleCollection)
            _dashArray = value
            update()
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' Starts with magnitude 10 and angle 0, pointing right.
        InitPolar(10, 0)
    End Sub
    Public Overloads Function Clone() As Zeiger
        Dim myClone As New Zeiger
        ' The copy carries only magnitude and angle. Anchor, length, head size, brush, thickness
        ' and dash pattern start at their defaults.
        myClone.InitPolar(Me.Betrag, Me.Winkel)
        Return myClone
    End Function
    Private Sub update()
        _canvas.Children.Clear()
        Dim ptLocAnker As Point = _ptAnker
        Dim ptLocBasis As New Point(_ptAnker.X, _ptAnker.Y)
        ' The head tip is first placed to the right of the anchor at distance Length and rotated
        ' later. The shaft end, by contrast, is computed directly with cos and sin.
        ptLocBasis.X += 1 * Length
        ptLocBasis.Y -= 0 * Length
        Dim ptLocBasisPfeil As New Point(_ptAnker.X, _ptAnker.Y)
        ' The shaft stops at Length − head height from the anchor, where the head's base begins.
        ' With Length 30 and height 10 it is 20 px long.
        ptLocBasisPfeil.X += Math.Cos(Winkel) * (Length - SizeHead.Height)
        ptLocBasisPfeil.Y -= Math.Sin(Winkel) * (Length - SizeHead.Height)

        Dim pGeoGroup As New GeometryGroup
        Dim linePfeil As New LineGeometry
        linePfeil.StartPoint = ptLocAnker
        linePfeil.EndPoint = ptLocBasisPfeil
        pGeoGroup.Children.Add(linePfeil)
        Dim pathPfeil As New Path
        pathPfeil.Data = pGeoGroup
        pathPfeil.Stroke = Me.Stroke
        pathPfeil.StrokeThickness = Me.StrokeThickness
        ' Only the shaft gets the dash pattern; the head below is always solid.
        pathPfeil.StrokeDashArray = Me.StrokeDashArray
        _canvas.Children.Add(pathPfeil)

        Dim pGeo As New PathGeometry
        Dim pFigSpitze As New PathFigure
        pFigSpitze.StartPoint = ptLocBasis
        pFigSpitze.IsFilled = True
        pGeo.Figures.Add(pFigSpitze)

        ' Triangle with its tip at ptLocBasis and base corners SizeHead.Height behind it,
        ' SizeHead.Width above and below.
        Dim pt1 As New Point(ptLocBasis.X - SizeHead.Height, ptLocBasis.Y - SizeHead.Width)
        Dim pt2 As New Point(ptLocBasis.X - SizeHead.Height, ptLocBasis.Y + SizeHead.Width)
        Dim lineSeg As New LineSegment
        lineSeg.Point = pt1
        pFigSpitze.Segments.Add(lineSeg)
        lineSeg = New LineSegment
        lineSeg.Point = pt2
        pFigSpitze.Segments.Add(lineSeg)
        lineSeg = New LineSegment
        lineSeg.Point = ptLocBasis
        pFigSpitze.Segments.Add(lineSeg)


        Dim ptDrehzentrum As Point = ptLocAnker
        Dim trans As New RotateTransform
        ' A positive RotateTransform angle turns clockwise on screen, while Winkel counts
        ' counterclockwise, hence the minus sign. For example, Winkel π/2 gives −90°, turning the
        ' head from pointing right to pointing up around the anchor.
        trans.Angle = -Me.Winkel * 180 / Math.PI
        trans.CenterX = ptDrehzentrum.X
        trans.CenterY = ptDrehzentrum.Y

        pGeo.Transform = trans
        Dim pathSpitze As New Path
        pathSpitze.Data = pGeo
        pathSpitze.Stroke = Me.Stroke
        ' The head outline is fixed at 1 px and filled with the pointer brush, so StrokeThickness
        ' affects only the shaft.
        pathSpitze.StrokeThickness = 1
        pathSpitze.Fill = Me.Stroke
        _canvas.Children.Add(pathSpitze)
    End Sub
    Public Sub OnChange(ByVal sender As Komplex) Handles MyBase.ChangeEvent
        ' Redraws whenever the base class raises ChangeEvent.
        update()
    End Sub
End Class
