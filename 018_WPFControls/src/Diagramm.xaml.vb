' Draws an x/y chart in a WPF UserControl: linear or logarithmic axes with grid and labels,
' callback-supplied curves, marker lines, caller-supplied children and a draggable crosshair. Each
' redraw first runs AchsenSkalieren, whose xTeilung/yTeilung set the pixel frame (_xL, _xR, _yB,
' _yT), the range in effect (Phys_*_ist), the scale factors rx/ry and the tick steps. Every
' Phys_to_x/Phys_to_y mapping relies on that state. _Zeichnen then rebuilds DiagrammCanvas in
' layers and records ChildrenCountKurven and ChildrenCount, so ZeichneKurven and crosshair drags
' replace only the upper layers. Property setters redraw only in the designer, and failures go to
' the shared LastException instead of being thrown.
Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports WPFKernel.clsDrawing
Imports System.Windows.Media.Effects
Imports System.Windows.Markup
Imports System.Collections.Generic
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input

Partial Public Class Diagramm
    Inherits System.Windows.Controls.UserControl

#Region "Deklarationen"

#Region "Benötigte Datentypen"

    ''' <summary>
    ''' Supplies one curve point per call. The control passes Index 0, 1, 2 and so on; the callee
    ''' fills Phys_x and Phys_y and returns True, or returns False when there are no more points,
    ''' which ends the sequence. Verbinden False on a point starts a new, unconnected stretch of the
    ''' curve. The same index sequence is requested again on every redraw, and also by each
    ''' autoscaled axis, so the callee must be able to deliver it repeatedly and in the same order.
    ''' </summary>
    Public Delegate Function KurvenWert(ByVal Index As Integer, ByRef Phys_x As Double, ByRef Phys_y As Double, ByRef Verbinden As Boolean) As Boolean

    ''' <summary>
    ''' Same contract as KurvenWert, except that the Tag given to AddKurve is handed back on every
    ''' call, so one callback can serve several curves and tell them apart.
    ''' </summary>
    Public Delegate Function KurvenWert2(ByVal Tag As Object, ByVal Index As Integer, ByRef Phys_x As Double, ByRef Phys_y As Double, ByRef Verbinden As Boolean) As Boolean

    ''' <summary>
    ''' One registered curve with its stroke settings. FktWerte holds either a KurvenWert or a
    ''' KurvenWert2, stored as Object. CreatePathGeometry and the autoscaling loops tell the two
    ''' forms apart with TypeOf, and Tag is passed only to the KurvenWert2 form.
    ''' </summary>
    Private Structure stcKurven
        Dim br As Brush
        Dim StrokeDashArray As DoubleCollection
        Dim LinienDicke As Double
        Dim FktWerte As Object
        Dim Tag As Object
    End Structure

    ''' <summary>
    ''' Selects the mapping used by Phys_to_x/Phys_to_y and their inverses. Linear maps values
    ''' proportionally to pixels, while Logarithmisch maps Log10 of the value, so a logarithmic axis
    ''' needs a strictly positive range.
    ''' </summary>
    Public Enum enmAchsenTyp
        Linear
        Logarithmisch
    End Enum

    ''' <summary>
    ''' Keine takes Phys_x_min/Phys_x_max as they are. The other modes derive the range from curves,
    ''' marker lines and the bounds passed to AchsenSkalieren. Genaue_Grenzen uses that range
    ''' exactly, Rand_5_Prozent and Rand_10_Prozent widen it by that share, and Runden_1 rounds it
    ''' outward to one significant digit. Symetrisch makes the range ±max(|min|, |max|), and Beide
    ''' (both bounds from the data) is Genaue_Grenzen.
    ''' </summary>
    Public Enum enmAutoScale
        Keine
        Genaue_Grenzen
        Rand_5_Prozent
        Rand_10_Prozent
        Runden_1
        ''' <summary>
        ''' Runden_2_5_10 and Runden_10 hand the bounds to SyviNor.clsMathe. Keine never reaches
        ''' SetScaleValue, because PhysMinMaxWerteX and PhysMinMaxWerteY handle it before calling
        ''' it.
        ''' </summary>
        Runden_2_5_10
        Runden_10
        Symetrisch
        Beide = Genaue_Grenzen
    End Enum

    ''' <summary>
    ''' A vertical marker line, stored in VLinien under its x value. MindestabstandBeschriftung is
    ''' the pixel distance within which a bottom-axis label is dropped in favour of this line's
    ''' label.
    ''' </summary>
    Private Structure stcVLinie
        Dim br As Brush
        Dim Format As String
        Dim Liniendicke As Double
        Dim StrokeDashArray As DoubleCollection
        ''' <summary>
        ''' Oben puts the label above the plot area. Only lines with Oben False are checked by
        ''' KeineUeberlappung_x, because only their labels share the row of the bottom axis labels.
        ''' </summary>
        Dim Oben As Boolean
        Dim SignifikanteStellen As Integer
        Dim MindestabstandBeschriftung As Double
    End Structure

    ''' <summary>
    ''' Horizontal counterpart of stcVLinie, stored in HLinien under its y value. Rechts puts the
    ''' label to the right of the plot, and only lines with Rechts False compete with the left axis
    ''' labels in KeineUeberlappung_y.
    ''' </summary>
    Private Structure stcHLinie
        Dim br As Brush
        Dim Format As String
        Dim Liniendicke As Double
        Dim StrokeDashArray As DoubleCollection
        Dim Rechts As Boolean
        Dim SignifikanteStellen As Integer
        Dim MindestabstandBeschriftung As Double
    End Structure

    ''' <summary>
    ''' Turns an axis value into label text. When FktAchsenwertUnten or FktAchsenwertLinks is set,
    ''' it replaces the numeric and unit formatting for that axis, both for tick labels and for
    ''' crosshair labels. An empty result suppresses a tick label.
    ''' </summary>
    Public Delegate Function AchsenWert(ByVal Wert As Double) As String

    ''' <summary>
    ''' Maps a value to a pixel coordinate through the ByRef argument and returns whether that pixel
    ''' lies inside the plot area. Passing it in lets RahmenGitterDekade serve both axes with one
    ''' routine.
    ''' </summary>
    Private Delegate Function LogLineFunction(ByVal Phys_y As Double, ByRef y As Double) As Boolean

    ''' <summary>
    ''' How densely a logarithmic axis is labelled per decade, chosen by LogTeilung125 from the
    ''' space available per label. D1 labels only the decade values. D125 labels 2, 5 and 10 times
    ''' the decade start. D123456789 labels every whole multiple from 2 to 10 and places ticks at
    ''' the halves.
    ''' </summary>
    Private Enum enmLogarithmischeBeschritfung
        D1
        D125
        D123456789
    End Enum

#End Region

#Region "Dependency Properties"

    ''' <summary>
    ''' Margins in pixels between the control edge and the plot area. xTeilung and yTeilung subtract
    ''' them from the control size. The left and bottom margins hold the tick labels and the axis
    ''' titles.
    ''' </summary>
    Public Shared RahmenProperty As DependencyProperty = _
        DependencyProperty.Register("Rahmen", GetType(Thickness), _
        GetType(Diagramm), New PropertyMetadata(New Thickness(60, 25, 25, 60)))

    Public Shared AchsenTypXProperty As DependencyProperty = _
        DependencyProperty.Register("Achsentyp X", GetType(enmAchsenTyp), _
        GetType(Diagramm), New PropertyMetadata(enmAchsenTyp.Linear))

    Public Shared AchsenTypYProperty As DependencyProperty = _
        DependencyProperty.Register("Achsentyp Y", GetType(enmAchsenTyp), _
        GetType(Diagramm), New PropertyMetadata(enmAchsenTyp.Linear))

    Public Shared AutoSkalierungXProperty As DependencyProperty = _
        DependencyProperty.Register("AutoSkalierung X", GetType(enmAutoScale), _
        GetType(Diagramm), New PropertyMetadata(enmAutoScale.Keine))

    Public Shared AutoSkalierungYProperty As DependencyProperty = _
        DependencyProperty.Register("AutoSkalierung Y", GetType(enmAutoScale), _
        GetType(Diagramm), New PropertyMetadata(enmAutoScale.Keine))


    ''' <summary>
    ''' Minor tick step in axis units for a linear axis. With 0, Teilung125 derives the step from
    ''' the major step. On a logarithmic axis, a value above 0 instead replaces the
    ''' decades-per-label figure in LogTeilung125.
    ''' </summary>
    Public Shared UnterteilungXProperty As DependencyProperty = _
        DependencyProperty.Register("Unterteilungen X", GetType(Double), _
        GetType(Diagramm), New PropertyMetadata(CType(0.0, Double)))

    Public Shared UnterteilungYProperty As DependencyProperty = _
        DependencyProperty.Register("Unterteilungen Y", GetType(Double), _
        GetType(Diagramm), New PropertyMetadata(CType(0.0, Double)))

    Public Shared FontGroesseTitelProperty As DependencyProperty = _
    DependencyProperty.Register("Fontgröße Titel", GetType(Double), GetType(Diagramm), _
    New PropertyMetadata(CType(14, Double)))

    ''' <summary>
    ''' The default, Transparent, makes RahmenGitterZeichnen skip the background rectangle entirely.
    ''' </summary>
    Public Shared HintergrundfarbeProperty As DependencyProperty = _
        DependencyProperty.Register("Hintergrundfarbe", GetType(Color), _
        GetType(Diagramm), New PropertyMetadata(Colors.Transparent))

    Public Shared FarbeMinorProperty As DependencyProperty = _
        DependencyProperty.Register("FarbeMinor", GetType(Color), _
        GetType(Diagramm), New PropertyMetadata(Colors.LightGray))

    Public Shared FarbeMajorProperty As DependencyProperty = _
        DependencyProperty.Register("FarbeMajor", GetType(Color), _
        GetType(Diagramm), New PropertyMetadata(Colors.Gray))

    Public Shared LiniendickeMinorProperty As DependencyProperty = _
        DependencyProperty.Register("Liniendicke Minor", _
        GetType(Double), GetType(Diagramm), New PropertyMetadata(CType(1.0, Double)))

    Public Shared LiniendickeMajorProperty As DependencyProperty = _
        DependencyProperty.Register("Liniendicke Major", _
        GetType(Double), GetType(Diagramm), New PropertyMetadata(CType(1.0, Double)))

    Public Shared LiniendickeAchsenProperty As DependencyProperty = _
    DependencyProperty.Register("Liniendicke Achsen", _
    GetType(Double), GetType(Diagramm), New PropertyMetadata(CType(1.0, Double)))

    ''' <summary>
    ''' When set, x labels go through FormatEinheit. A leading space in the value separates number
    ''' and unit in the output.
    ''' </summary>
    Public Shared EinheitXProperty As DependencyProperty = _
DependencyProperty.Register("Einheit x", GetType(String), GetType(Diagramm), _
New PropertyMetadata(""))

    Public Shared EinheitYProperty As DependencyProperty = _
DependencyProperty.Register("Einheit y", GetType(String), GetType(Diagramm), _
New PropertyMetadata(""))

    ''' <summary>
    ''' Handed unchanged to SyviNor.clsTools.FormatEinheit with every x label that carries a unit.
    ''' </summary>
    Public Shared EinheitUnzulPraeffixXProperty As DependencyProperty = _
    DependencyProperty.Register("Einheit unz. Präffix x", GetType(String), GetType(Diagramm), _
    New PropertyMetadata(""))

    Public Shared EinheitUnzulPraeffixYProperty As DependencyProperty = _
       DependencyProperty.Register("Einheit unz. Präffix y", GetType(String), GetType(Diagramm), _
       New PropertyMetadata(""))

    ''' <summary>
    ''' The fixed range used when AutoSkalierungX is Keine. It is also the fallback for the other
    ''' modes when no curve or marker line supplies values. The defaults 1 and 10 are both positive,
    ''' so they also suit a logarithmic axis.
    ''' </summary>
    Public Shared Phys_x_minProperty As DependencyProperty = _
       DependencyProperty.Register("Phys x_min", GetType(Double), _
       GetType(Diagramm), New PropertyMetadata(CType(1.0, Double)))

    Public Shared Phys_x_maxProperty As DependencyProperty = _
    DependencyProperty.Register("Phys x_max", GetType(Double), _
    GetType(Diagramm), New PropertyMetadata(CType(10.0, Double)))

    Public Shared Phys_y_minProperty As DependencyProperty = _
    DependencyProperty.Register("Phys y_min", GetType(Double), _
    GetType(Diagramm), New PropertyMetadata(CType(1.0, Double)))

    Public Shared Phys_y_maxProperty As DependencyProperty = _
    DependencyProperty.Register("Phys y_max", GetType(Double), _
    GetType(Diagramm), New PropertyMetadata(CType(10.0, Double)))

    Public Shared TitelXProperty As DependencyProperty = _
DependencyProperty.Register("Titel x", GetType(String), GetType(Diagramm), _
New PropertyMetadata(""))

    Public Shared TitelYProperty As DependencyProperty = _
    DependencyProperty.Register("Titel Y", GetType(String), GetType(Diagramm), _
    New PropertyMetadata(""))

    ''' <summary>
    ''' Composite format string that wraps each x label, where {0} receives the formatted number. An
    ''' empty string suppresses the x tick labels, the inner x labels and the crosshair's x label.
    ''' </summary>
    Public Shared FormatXProperty As DependencyProperty = _
     DependencyProperty.Register("Format X", GetType(String), _
     GetType(Diagramm), New PropertyMetadata("{0}"))

    Public Shared FormatYProperty As DependencyProperty = _
 DependencyProperty.Register("Format Y", GetType(String), _
 GetType(Diagramm), New PropertyMetadata("{0}"))

    ''' <summary>
    ''' Wished pixel spacing between x labels. xTeilung_Linear multiplies it by rx to get the
    ''' physical span that Teilung125 turns into a 1-2-5 step. It is also the default overlap
    ''' distance for vertical marker lines.
    ''' </summary>
    Public Shared AbstandBeschriftungXProperty As DependencyProperty = _
  DependencyProperty.Register("Abstand Beschr. X", GetType(Double), _
  GetType(Diagramm), New PropertyMetadata(CType(80.0, Double)))

    Public Shared AbstandBeschriftungYProperty As DependencyProperty = _
  DependencyProperty.Register("Abstand Beschr. Y", GetType(Double), _
  GetType(Diagramm), New PropertyMetadata(CType(60.0, Double)))

    ''' <summary>
    ''' Enables the draggable crosshair. All three mouse handlers do nothing while this is False.
    ''' </summary>
    Public Shared FadenkreuzProperty As DependencyProperty = _
      DependencyProperty.Register("Fadenkreuz", _
      GetType(Boolean), GetType(Diagramm), New PropertyMetadata(CType(False, Boolean)))


    Public Shared FadenkreuzForegroundProperty As DependencyProperty = _
      DependencyProperty.Register("FadenkreuzForeground", _
      GetType(Color), GetType(Diagramm), _
      New PropertyMetadata(Color.FromArgb(255, 128, 0, 128)))

    Public Shared FadenkreuzBackgroundProperty As DependencyProperty = _
      DependencyProperty.Register("FadenkreuzBackground", _
      GetType(Color), GetType(Diagramm), _
      New PropertyMetadata(Color.FromArgb(255, 255, 255, 196)))

    Public Shared FadenkreuzBorderProperty As DependencyProperty = _
      DependencyProperty.Register("FadenkreuzBorder", _
      GetType(Color), GetType(Diagramm), _
      New PropertyMetadata(Color.FromArgb(255, 128, 0, 128)))

    ''' <summary>
    ''' Thickness of both crosshair lines. The intersection circle is drawn with half of this value.
    ''' </summary>
    Public Shared FadenkreuzLiniendickeProperty As DependencyProperty = _
      DependencyProperty.Register("FadenkreuzLiniendicke", _
      GetType(Double), GetType(Diagramm), _
      New PropertyMetadata(CType(2.0, Double)))

#End Region

#Region "Public"

#Region "Minor/Major Teilstriche"
    '
    ' AchsenMajorTick
    '   Die Länge der Haupteinteilung in Pixel. Standard ist 8
    ' 
    ' AchsenMinorTick
    '   Die Länge der Zwischeneinteilungen der Achse in Pixel. Stanadard ist 5
    '

    Public AchsenMajorTick As Double = 8 'px
    Public AchsenMinorTick As Double = 5 'px

#End Region

#Region "User Child Objekte"
    ' Die Controls, die unter der Achse gezeichnet werden sollen
    Private UserChildsBefore As New List(Of System.Windows.FrameworkElement)
    ' Die Controls, die über (nach) der Achse gezeichnet werden sollen
    Private UserChildsAfter As New List(Of System.Windows.FrameworkElement)

#End Region

#Region "Achsenbeschriftung"

    ' Funktionen zur Berechnung des Wertes der angezeigt werden soll
    Public FktAchsenwertUnten As AchsenWert = Nothing
    Public FktAchsenwertLinks As AchsenWert = Nothing

#End Region

#End Region

#Region "Private"

#Region "Fehlerbehandlung"

    ''' <summary>
    ''' Shared by every instance. Methods wrapped in Try store a caught exception here and report
    ''' failure through False or Nothing instead of throwing, so a caller reads LastException after
    ''' a failed call. Any instance overwrites the previous entry.
    ''' </summary>
    Private Shared _LastException As Exception = Nothing
    ''' <summary>
    ''' Set by InitTestLog. WriteTestLog appends to this path.
    ''' </summary>
    Private Shared _LogFileName As String

#End Region

#Region "Declaration Variablen"

    ' Die Collections, die die gezeichneten Kurven beinhalten

    Private Kurven As New List(Of stcKurven)

    ''' <summary>
    ''' Minor step on a linear x axis, in axis units, set by Teilung125. The major, labelled step is
    ''' kept in x_phys_b.
    ''' </summary>
    Private x_phys_t As Double

    Private x_phys_b As Double

    Private y_phys_t As Double

    Private y_phys_b As Double

    ''' <summary>
    ''' Axis units per pixel on the x axis, or Log10 units per pixel when the axis is logarithmic.
    ''' Every pixel mapping multiplies or divides by it. A value of 0 means the axis has no usable
    ''' range.
    ''' </summary>
    Private rx As Double

    Private ry As Double

    ''' <summary>
    ''' Log10 of Phys_x_min_ist, cached by xTeilung_Logarithmisch for the logarithmic mappings so
    ''' they need not recompute it.
    ''' </summary>
    Private Log_x_min As Double

    Private Log_y_min As Double

    ' Einheiten, die beim logarithmischen Achsentyp beschriftet werden

    Private Beschriftung_Log_x As enmLogarithmischeBeschritfung

    Private Beschriftung_Log_y As enmLogarithmischeBeschritfung

    ' Achsenabmessungen in Pixel
    Private AchsenWidth As Double

    Private AchsenHeight As Double

    ''' <summary>
    ''' Pixel edges of the plot area inside DiagrammCanvas. _xL and _xR are left and right. _yB is
    ''' the top edge (Rahmen.Top) and _yT the bottom edge, so pixel y grows downward from _yB to _yT
    ''' while axis values grow upward.
    ''' </summary>
    Private _xL As Double

    Private _xR As Double

    Private _yB As Double

    Private _yT As Double

    ''' <summary>
    ''' Marker lines keyed by their axis value. Setting a line at an existing value replaces it.
    ''' With autoscaling, each key also widens the range.
    ''' </summary>
    Private VLinien As New Dictionary(Of Double, stcVLinie)

    Private HLinien As New Dictionary(Of Double, stcHLinie)

    ' Die Physikalischen Grenzen der Achsen, die beschriftet werden
    Private _Phys_xmin As Double = Double.MaxValue
    ''' <summary>
    ''' Bounds from the last AchsenSkalieren call. MaxValue for a minimum and MinValue for a maximum
    ''' mean "no bound", so any data value replaces them during autoscaling. _Zeichnen passes them
    ''' back to AchsenSkalieren on every redraw, which keeps them in force.
    ''' </summary>
    Private _Phys_xmax As Double = Double.MinValue
    Private _Phys_ymin As Double = Double.MaxValue
    Private _Phys_ymax As Double = Double.MinValue

    ''' <summary>
    ''' The range actually in effect after scaling, exposed through Phys_x_min_ist and its siblings.
    ''' The mappings and tick loops use these, not the Phys_x_min dependency properties.
    ''' </summary>
    Private _Phys_x_min_ist As Double
    Private _Phys_x_max_ist As Double
    Private _Phys_y_min_ist As Double
    Private _Phys_y_max_ist As Double

    ''' <summary>
    ''' Clipped child canvas that holds the curve paths. AddKurvenCanvas creates a new one on each
    ''' full redraw.
    ''' </summary>
    Private KurvenCanvas As Canvas

    ''' <summary>
    ''' Layer markers into DiagrammCanvas.Children. ChildrenCountKurven is the count once the static
    ''' layers and KurvenCanvas are in place. ChildrenCount is the count once marker lines and
    ''' after-children have been added. ZeichneKurven and the crosshair redraw remove children from
    ''' these indices upward to rebuild only the upper layers.
    ''' </summary>
    Private ChildrenCount, ChildrenCountKurven As Integer

    ''' <summary>
    ''' Crosshair position in axis units. Nothing keeps the crosshair in the middle of the plot
    ''' area.
    ''' </summary>
    Private _Fadenkreuz_Phys_x As Double? = Nothing
    Private _Fadenkreuz_Phys_y As Double? = Nothing
    ''' <summary>
    ''' Which crosshair line the current left-button drag moves. It is set on button down and reset
    ''' to none on button up.
    ''' </summary>
    Private DragingMode As enmDragingMode

    ''' <summary>
    ''' Hit tolerance in pixels for grabbing a crosshair line or its intersection.
    ''' </summary>
    Private Const FadenkreuzClickGenauigkeit As Double = 6.0 '' Px

    ''' <summary>
    ''' True when the position came through the public setter rather than a drag. The crosshair
    ''' label then uses 15 significant digits instead of the pixel-based count.
    ''' </summary>
    Private _Fadenkreuz_Phys_x_manuell As Boolean = False
    Private _Fadenkreuz_Phys_y_manuell As Boolean = False

#End Region

#End Region

#End Region

#Region "Überschriebene Methoden"

    ''' <summary>
    ''' Hooks the crosshair handlers to DiagrammCanvas, which comes from the XAML part.
    ''' InitializeComponent must run first so that DiagrammCanvas exists.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler DiagrammCanvas.MouseLeftButtonDown, AddressOf FadenkreuzMouseLeftButtonDown
        AddHandler DiagrammCanvas.MouseLeftButtonUp, AddressOf FadenkreuzMouseLeftButtonUp
        AddHandler DiagrammCanvas.MouseMove, AddressOf FadenkreuzMouseMove
    End Sub

    ''' <summary>
    ''' Any size change rebuilds the whole chart, since the pixel frame and the scale factors are
    ''' derived from ActualWidth and ActualHeight.
    ''' </summary>
    Private Sub Diagramm_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        Zeichnen()
    End Sub

#End Region

#Region "Properties"

#Region "Fehlerbehandlung"

    Public Shared ReadOnly Property LastException() As Exception
        Get
            Return _LastException
        End Get
    End Property

#End Region

#Region "Skalierungswerte des Scope"

    ''' <summary>
    ''' Let callers read the plot frame computed by the last scaling, for example to position their
    ''' own children in the same pixel coordinates.
    ''' </summary>
    Public ReadOnly Property xL As Double
        Get
            Return _xL
        End Get
    End Property

    Public ReadOnly Property xR As Double
        Get
            Return _xR
        End Get
    End Property

    Public ReadOnly Property yB As Double
        Get
            Return _yB
        End Get
    End Property

    Public ReadOnly Property yT As Double
        Get
            Return _yT
        End Get
    End Property

#End Region

#Region "Boolean ist Achse skaliert"

    ''' <summary>
    ''' False while rx is 0, which xTeilung_Linear produces when the range minimum equals its
    ''' maximum.
    ''' </summary>
    Public ReadOnly Property IstAchseSkaliertX As Boolean
        Get
            Return rx <> 0
        End Get
    End Property

    Public ReadOnly Property IstAchseSkaliertY As Boolean
        Get
            Return ry <> 0
        End Get
    End Property

#End Region

#Region "Dependency Properties"
    '
    ' Eigenschaft: Rahmen
    '   Der Rahmen, oberhalb dessen die Kurven gezeichnet werden
    Public Property Rahmen() As Thickness
        Get
            ' If GetValue yields Nothing, the getter returns the default Thickness, since Nothing
            ' converts to a structure's default value.
            Dim d As Object
            d = Me.GetValue(RahmenProperty)
            If d Is Nothing Then
                Return Nothing
            Else
                Return d
            End If
        End Get
        Set(ByVal value As Thickness)
            ' At run time setting a property only stores it. The chart is redrawn here only inside
            ' the designer, so code must call Zeichnen after changing properties; the other
            ' setters follow the same pattern.
            Me.SetValue(RahmenProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Hintergrundfarbe
    '   Die Hintergrundfarbe, die für die Brush-Eigenschaft LayoutRoot.Background verwendet wird
    Public Property Hintergrundfarbe() As Color
        Get
            Dim d As Object
            d = Me.GetValue(HintergrundfarbeProperty)
            If d Is Nothing Then
                Return Nothing
            Else
                Return d
            End If
        End Get
        Set(ByVal value As Color)
            Me.SetValue(HintergrundfarbeProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: FarbeMinor
    '   Die Farbe, die für die Brush-Eigenschaft Minor-Gridlines verwendet wird
    Public Property FarbeMinor() As Color
        Get
            Dim d As Object
            d = Me.GetValue(FarbeMinorProperty)
            If d Is Nothing Then
                Return Nothing
            Else
                Return d
            End If
        End Get
        Set(ByVal value As Color)
            Me.SetValue(FarbeMinorProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: FarbeMajor
    '   Die Farbe, die für die Brush-Eigenschaft der Major-Gridlines verwendet wird
    Public Property FarbeMajor() As Color
        Get
            Dim d As Object
            d = Me.GetValue(FarbeMajorProperty)
            If d Is Nothing Then
                Return Nothing
            Else
                Return d
            End If
        End Get
        Set(ByVal value As Color)
            Me.SetValue(FarbeMajorProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Auto-Skalierung x
    '   Der Skalierungsmodus für die X-Achse
    Public Property AutoSkalierungX() As enmAutoScale
        Get
            Return CType(Me.GetValue(AutoSkalierungXProperty), enmAutoScale)
        End Get
        Set(ByVal value As enmAutoScale)
            Me.SetValue(AutoSkalierungXProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Auto-Skalierung y
    '   Der Skalierungsmodus für die y-Achse
    Public Property AutoSkalierungY() As enmAutoScale
        Get
            Return CType(Me.GetValue(AutoSkalierungYProperty), enmAutoScale)
        End Get
        Set(ByVal value As enmAutoScale)
            Me.SetValue(AutoSkalierungYProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Achsentyp x
    '   Der Typ der x-Achse(linear oder logarithmisch)

    Public Property AchsenTypX() As enmAchsenTyp
        Get
            Return CType(Me.GetValue(AchsenTypXProperty), enmAchsenTyp)
        End Get
        Set(ByVal value As enmAchsenTyp)
            Me.SetValue(AchsenTypXProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Achsentyp y
    '   Der Typ der y-Achse(linear oder logarithmisch)
    Public Property AchsenTypY() As enmAchsenTyp
        Get
            Return CType(Me.GetValue(AchsenTypYProperty), enmAchsenTyp)
        End Get
        Set(ByVal value As enmAchsenTyp)
            Me.SetValue(AchsenTypYProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Unterteilungen x
    '   Die Ziffernangabe zur Unterteilung der Skala der unteren Achse
    Public Property UnterteilungX() As Double
        Get
            Return Me.GetValue(UnterteilungXProperty)
        End Get
        Set(ByVal value As Double)
            ' Negative values are stored as 0, which selects the automatic minor step.
            Me.SetValue(UnterteilungXProperty, Math.Max(value, 0))

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    '
    ' Eigenschaft: Unterteilungen y
    '   Die Ziffernangabe zur Unterteilung der Skala der linken Achse
    Public Property UnterteilungY() As Double
        Get
            Return Me.GetValue(UnterteilungYProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(UnterteilungYProperty, Math.Max(value, 0))

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: LiniendickeMajor
    '   Die Liniendicke der Major-Gridlines
    Public Property LiniendickeMajor() As Double
        Get
            Return Me.GetValue(LiniendickeMajorProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(LiniendickeMajorProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: LiniendickeMinor
    '   Die Liniendicke der Minor-Gridlines
    Public Property LiniendickeMinor() As Double
        Get
            Return Me.GetValue(LiniendickeMinorProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(LiniendickeMinorProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: LiniendickeAchsen
    '   Die Liniendicke der Achsen
    Public Property LiniendickeAchsen() As Double
        Get
            Return Me.GetValue(LiniendickeAchsenProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(LiniendickeAchsenProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: FontGroesseTitel
    '   Die Schriftgröße für den Titel
    Public Property FontGroesseTitel() As Double
        Get
            Return Me.GetValue(FontGroesseTitelProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(FontGroesseTitelProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    '
    ' Eigenschaft: Phys x_min
    '   Der kleinste Wert des Diagrammscope
    Public Property Phys_x_min() As Double
        Get
            Return Me.GetValue(Phys_x_minProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(Phys_x_minProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Phys x_max
    '   Der größte Wert des Diagrammscope
    Public Property Phys_x_max() As Double
        Get
            Return Me.GetValue(Phys_x_maxProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(Phys_x_maxProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Phys Y_min
    '   Der kleinste Wert des Diagrammscope
    Public Property Phys_y_min() As Double
        Get
            Return Me.GetValue(Phys_y_minProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(Phys_y_minProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Phys Y_max
    '   Der größte Wert des Diagrammscope
    Public Property Phys_y_max() As Double
        Get
            Return Me.GetValue(Phys_y_maxProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(Phys_y_maxProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Abstand Beschr. x
    '   Der mindestabstand zwischen den Zahlen bei Beschriftung der unteren Achse
    Public Property AbstandBeschriftungX() As Double
        Get
            Return Me.GetValue(AbstandBeschriftungXProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(AbstandBeschriftungXProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Abstand Beschr. y
    '   Der mindestabstand zwischen den Zahlen bei Beschriftung der linken Achse
    Public Property AbstandBeschriftungY() As Double
        Get
            Return Me.GetValue(AbstandBeschriftungYProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(AbstandBeschriftungYProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Titel x
    '   Der Titel der x-Achse
    Public Property TitelX() As String
        Get
            Return Me.GetValue(TitelXProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(TitelXProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: TitelY
    '   Der Titel der y-Achse
    Public Property TitelY() As String
        Get
            Return Me.GetValue(TitelYProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(TitelYProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Format x
    '   Das Format, in dem die Zahloen der unteren Achse dargestellt werden
    Public Property FormatX() As String
        Get
            Return Me.GetValue(FormatXProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(FormatXProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Format y
    '   Das Format, in dem die Zahloen der linken Achse dargestellt werden
    Public Property FormatY() As String
        Get
            Return Me.GetValue(FormatYProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(FormatYProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Einheit x
    '   Die Einheit der unteren Achse
    Public Property EinheitX() As String
        Get
            Return Me.GetValue(EinheitXProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(EinheitXProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property

    '
    ' Eigenschaft: Einheit unz. Präffix x
    '   Der unzulässiges Einheitenpräffix der unteren Achse
    Public Property EinheitUnzulPraeffixX() As String
        Get
            Return Me.GetValue(EinheitUnzulPraeffixXProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(EinheitUnzulPraeffixXProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: Einheit unz. Präffix y
    '   Der unzulässiges Einheitenpräffix der linken Achse
    Public Property EinheitUnzulPraeffixY() As String
        Get
            Return Me.GetValue(EinheitUnzulPraeffixYProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(EinheitUnzulPraeffixYProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    '
    ' Eigenschaft: Einheit y
    '   Die Einheit der linken Achse
    Public Property EinheitY() As String
        Get
            Return Me.GetValue(EinheitYProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(EinheitYProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property

    '
    ' Eigenschaft: Fadenkreuz
    '   Ein Fadenkreuz anzeigen, wenn der Mauszeiger sich über dem Diagramm befindet.
    Public Property Fadenkreuz() As Boolean
        Get
            Return Me.GetValue(FadenkreuzProperty)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(FadenkreuzProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: FadenkreuzForeground
    '   
    Public Property FadenkreuzForeground() As Color
        Get
            Dim d As Object
            d = Me.GetValue(FadenkreuzForegroundProperty)
            If d Is Nothing Then
                Return Nothing
            Else
                Return d
            End If
        End Get
        Set(ByVal value As Color)
            Me.SetValue(FadenkreuzForegroundProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: FadenkreuzBackground
    '   
    Public Property FadenkreuzBackground() As Color
        Get
            Dim d As Object
            d = Me.GetValue(FadenkreuzBackgroundProperty)
            If d Is Nothing Then
                Return Nothing
            Else
                Return d
            End If
        End Get
        Set(ByVal value As Color)
            Me.SetValue(FadenkreuzBackgroundProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: FadenkreuzBorder
    '   
    Public Property FadenkreuzBorder() As Color
        Get
            Dim d As Object
            d = Me.GetValue(FadenkreuzBorderProperty)
            If d Is Nothing Then
                Return Nothing
            Else
                Return d
            End If
        End Get
        Set(ByVal value As Color)
            Me.SetValue(FadenkreuzBorderProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property
    '
    ' Eigenschaft: FadenkreuzLiniendicke
    '   
    Public Property FadenkreuzLiniendicke() As Double
        Get
            Return Me.GetValue(FadenkreuzLiniendickeProperty)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(FadenkreuzLiniendickeProperty, value)

            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                Zeichnen()
            End If
        End Set
    End Property


#End Region

#Region "Physikalische Grenzwerte"

    ''' <summary>
    ''' The range the axes actually show. It is written by PhysMinMaxWerteX/Y and, with autoscaling,
    ''' differs from Phys_x_min/Phys_x_max.
    ''' </summary>
    Public Property Phys_x_min_ist() As Double
        Get
            Return _Phys_x_min_ist
        End Get
        Private Set(ByVal value As Double)
            _Phys_x_min_ist = value
        End Set
    End Property

    Public Property Phys_x_max_ist() As Double
        Get
            Return _Phys_x_max_ist
        End Get
        Private Set(ByVal value As Double)
            _Phys_x_max_ist = value
        End Set
    End Property

    Public Property Phys_y_min_ist() As Double
        Get
            Return _Phys_y_min_ist
        End Get
        Private Set(ByVal value As Double)
            _Phys_y_min_ist = value
        End Set
    End Property

    Public Property Phys_y_max_ist() As Double
        Get
            Return _Phys_y_max_ist
        End Get
        Private Set(ByVal value As Double)
            _Phys_y_max_ist = value
        End Set
    End Property

#End Region

#End Region

#Region "Public Methoden"

#Region "KurvenCanvas"

    ''' <summary>
    ''' Creates the curve layer as a separate canvas clipped to the plot rectangle, so curve
    ''' segments outside the axis range are cut at the frame instead of covering margins and labels.
    ''' IsHitTestVisible False lets mouse input over the curves reach DiagrammCanvas and its
    ''' crosshair handlers.
    ''' </summary>
    Private Function AddKurvenCanvas() As Boolean
        Try
            KurvenCanvas = New Canvas()
            KurvenCanvas.Background = New SolidColorBrush(Colors.Transparent)
            KurvenCanvas.IsHitTestVisible = False
            Dim RectangleClipRegion As RectangleGeometry = Nothing
            RectangleClipRegion = New RectangleGeometry
            ' Rect takes the top-left corner, which is (_xL, _yB) because _yB is the top pixel
            ' edge.
            RectangleClipRegion.Rect = New Rect(_xL, _yB, AchsenWidth, AchsenHeight)
            KurvenCanvas.Clip = RectangleClipRegion
            DiagrammCanvas.Children.Add(KurvenCanvas)

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

#End Region

#Region "AchsenSkalieren"

    ''' <summary>
    ''' Setzt den Skalierungsmaßstab in Abhängigkeit der Dependencyproperties:
    ''' - AutoskalierungX
    ''' - AutoskalierungY
    ''' - Phys_x_min
    ''' - Phys_x_max
    ''' - Phys_y_min
    ''' - Phys_y_max bzw. der phy x,y Minimum und -Maximum, welche in phys_xmin, ... übergeben werden.
    ''' Bei gesetzter Auto-skalierung, ist die physikalische Min- und Maxima auch von den zu zeichnenden Kurven und Linien abhängig.
    ''' </summary>
    ''' <param name="Phys_xmin">Minimalwert der X-Achse</param>
    ''' <param name="Phys_xmax">Maximalwert der X-Achse</param>
    ''' <param name="Phys_ymin">Minimalwert der Y-Achse</param>
    ''' <param name="Phys_ymax">Maximalwert der Y-Achse</param>
    ''' <returns>Boolean ob die Methode erfogreich ausgeführt wurde</returns>
    Public Function AchsenSkalieren(Optional ByVal Phys_xmin As Double = Double.MaxValue, _
                                    Optional ByVal Phys_xmax As Double = Double.MinValue, _
                                    Optional ByVal Phys_ymin As Double = Double.MaxValue, _
                                    Optional ByVal Phys_ymax As Double = Double.MinValue) As Boolean

        ' Min- max Werte setzen
        _Phys_xmin = Phys_xmin
        ' The bounds are kept in fields so later redraws, which call AchsenSkalieren again with
        ' them, keep using them. A call with no arguments resets them to "no bound".
        _Phys_xmax = Phys_xmax
        _Phys_ymin = Phys_ymin
        _Phys_ymax = Phys_ymax

        ' x is divided before y, and AndAlso skips the y division when x fails. ActualWidth and
        ' ActualHeight are the full control size; xTeilung and yTeilung subtract the margins.
        Return xTeilung(Me.ActualWidth) AndAlso yTeilung(Me.ActualHeight)
    End Function

#End Region

#Region "Kurven aufbereiten"
    ''' <summary>
    ''' Aktuelle Kurven löschen und die benutzerdefinierten Kurven neu einfügen. Direkt nach Add oder Clearkurven ausgeführt wird, werden auch alle Achsenbeschriftungen, Linien und benutzdefinierte Controls, die dieser Methode untergeordnet sind wieder gezeichnet.
    ''' </summary>
    ''' <returns>Boolean ob die Funktion erfolgreich ausgeführt wurde.</returns>
    ''' 
    Public Function Zeichnen() As Boolean
        ' Public entry for a full rebuild. _Zeichnen(False) clears DiagrammCanvas and draws every
        ' layer again.
        Return _Zeichnen()
    End Function

    ''' <summary>
    ''' Redraws only the curves, marker lines, after-children and crosshair over the existing grid
    ''' and axes, without scaling again. This suits new curve data within an unchanged range. If
    ''' nothing has been drawn yet, it falls back to a full Zeichnen, because the curve canvas and
    ''' layer markers only exist after that.
    ''' </summary>
    Public Function ZeichneKurven() As Boolean
        Try


            If DiagrammCanvas.Children.Count = 0 Then Return Zeichnen()

            If Me.ActualWidth > 0 AndAlso Me.ActualHeight > 0 Then

                If Fadenkreuz Then
                    ' With the crosshair on, its children from ChildrenCount upward are removed
                    ' first.
                    For i = DiagrammCanvas.Children.Count - 1 To ChildrenCount Step -1
                        DiagrammCanvas.Children.RemoveAt(i)
                    Next
                End If

                ' Kurven löschen 
                KurvenCanvas.Children.Clear()
                ' Removing everything from ChildrenCountKurven upward also detaches the marker
                ' lines and after-children. AddKurvenVisuals can then add the same after-children
                ' again, since a WPF element can belong to only one parent panel.
                For i = DiagrammCanvas.Children.Count - 1 To ChildrenCountKurven Step -1
                    DiagrammCanvas.Children.RemoveAt(i)
                Next

                Return AddKurvenVisuals()

            End If

            ' A control that has no size yet reports success without drawing.
            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the chart in layer order: before-children, background and grid, axes with labels,
    ''' titles, the curve canvas, and then curves, marker lines, after-children and crosshair from
    ''' AddKurvenVisuals. Results are combined with And, so every step runs even after one fails,
    ''' and the result is False if any failed. With FadenkreuzModus True it only rescales and
    ''' replaces the crosshair, which keeps dragging cheap.
    ''' </summary>
    Private Function _Zeichnen(Optional FadenkreuzModus As Boolean = False) As Boolean
        Try
            If Me.ActualWidth > 0 AndAlso Me.ActualHeight > 0 Then


                ' Scaling runs on every redraw with the stored bounds, so autoscaled ranges follow
                ' the current curves and marker lines. If the control has no size yet or scaling
                ' fails, nothing is redrawn.
                If AchsenSkalieren(_Phys_xmin, _Phys_xmax, _Phys_ymin, _Phys_ymax) Then
                    Dim PaintRet As Boolean = True

                    If FadenkreuzModus Then
                        ' In crosshair mode, the children from ChildrenCount upward are the
                        ' crosshair lines, circle and labels. Removing them leaves every lower
                        ' layer in place.
                        For i = DiagrammCanvas.Children.Count - 1 To ChildrenCount Step -1
                            DiagrammCanvas.Children.RemoveAt(i)
                        Next

                        If Fadenkreuz Then
                            PaintRet = PaintRet And ZeichneFadenkreuz()
                        End If

                        Return PaintRet
                    End If

                    ' Clearing first detaches all previous children, including the user children
                    ' that are added again next.
                    DiagrammCanvas.Children.Clear()

                    ' Before-children go in first, so grid, axes and curves are drawn over them.
                    PaintRet = PaintRet And _
                        AddUserChilds(UserChildsBefore)

                    ' Zeichnet Gitternetz, den Rahmen und die Unterlagerung
                    PaintRet = PaintRet And RahmenGitterZeichnen()

                    ' Zeichnet die x-Achse
                    If AchsenTypX = enmAchsenTyp.Linear Then
                        PaintRet = PaintRet And AchseUntenZeichnen_Linear()
                    Else
                        PaintRet = PaintRet And AchseUntenZeichnen_Logaritmisch()
                    End If


                    ' Zeichnet die Linke Achse
                    If AchsenTypY = enmAchsenTyp.Linear Then
                        PaintRet = PaintRet And AchseLinksZeichnen_linear()
                    Else
                        PaintRet = PaintRet And AchseLinksZeichnen_Logaritmisch()
                    End If

                    ' Zeichnet die Titel der Achsen
                    If TitelX <> "" AndAlso Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                        ' The x title is centred under the plot near the bottom of the margin, and
                        ' it is not drawn in the designer. With default margins and a 400 px high
                        ' control, _yT is 340 and the title's y position is 340 + 60 − 14 − 3 =
                        ' 383.
                        DiagrammCanvas.Children.Add(DrawCanvasText(TitelX, (_xR + _xL) / 2, _yT + Rahmen.Bottom - FontGroesseTitel - 3, Me.Foreground, FontGroesseTitel, Me.FontFamily, HorizontalAlignment.Center, VerticalAlignment.Top))
                    End If

                    If TitelY <> "" AndAlso Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                        ' The y title is written vertically at FontGroesseTitel + 7 pixels from
                        ' the left edge (21 with the default size), centred on the plot height.
                        DiagrammCanvas.Children.Add(DrawCanvasTextVertical(TitelY, FontGroesseTitel + 7, (_yB + _yT) / 2, Me.Foreground, FontGroesseTitel, Me.FontFamily))
                    End If

                    ' Das Kurvencanvas wird hinzugefügt
                    PaintRet = PaintRet And AddKurvenCanvas()


                    ' Zeichenet die Kurven auf das Kurvencanvas
                    PaintRet = PaintRet And AddKurvenVisuals()

                    Return PaintRet

                End If

            End If

            Return True

        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Draws the upper layers and records where they start. Curves go into KurvenCanvas, which is
    ''' already a child, so drawing them does not shift the recorded indices.
    ''' </summary>
    Private Function AddKurvenVisuals() As Boolean
        ChildrenCountKurven = DiagrammCanvas.Children.Count

        Dim retval As Boolean = True

        retval = retval And AddKurven()

        retval = retval And AddHLinien()
        retval = retval And AddVLinien()

        ' Das Fadenkreuz belibt zum Schluss
        retval = retval And AddUserChilds(UserChildsAfter)
        ' Everything added from here on belongs to the crosshair. It has to stay the topmost layer
        ' so that it can be replaced on its own.
        ChildrenCount = DiagrammCanvas.Children.Count

        If Fadenkreuz Then
            retval = retval And ZeichneFadenkreuz()
        End If
        Return retval
    End Function

#End Region

#Region "Rahmen und Gitter zeichnen"

    ''' <summary>
    ''' Draws background, minor grid, major grid and axis lines only when both axes have a range;
    ''' with just one usable axis, only that axis line is drawn. The linear or logarithmic helpers
    ''' fill lists of pixel positions: major lines go into the _b lists and minor ones into the _t
    ''' lists. Minor lines are drawn first so the major lines lie on top.
    ''' </summary>
    Private Function RahmenGitterZeichnen() As Boolean
        Try
            If x_Achse_zeichnen() AndAlso y_Achse_zeichnen() Then

                Dim phys_x_minors_b, phys_x_minors_t, phys_y_minors_b, phys_y_minors_t As New List(Of Double)


                ' A transparent rather than empty background makes the whole canvas hit-testable.
                ' The crosshair mouse handlers therefore also fire over empty plot area.
                DiagrammCanvas.Background = New SolidColorBrush(Colors.Transparent)

                ' Erstellt die Listen mit den Minor- und Major-Interwallen
                If AchsenTypX = enmAchsenTyp.Linear Then
                    RahmenGitterLinear_X(phys_x_minors_b, phys_x_minors_t)
                Else
                    RahmenGitterLogarithmisch_X(phys_x_minors_b, phys_x_minors_t)
                End If
                If AchsenTypY = enmAchsenTyp.Linear Then
                    RahmenGitterLinear_Y(phys_y_minors_b, phys_y_minors_t)
                Else
                    RahmenGitterLogarithmisch_Y(phys_y_minors_b, phys_y_minors_t)
                End If

                ' Zeichnet den Hintergrund
                If Not Color.Equals(Hintergrundfarbe, Colors.Transparent) Then _
                    DiagrammCanvas.Children.Add(DrawCanvasRectangle(New SolidColorBrush(Hintergrundfarbe), _xL, _yB, _xR, _yT))

                ' Zeichnen der Minorgitter
                For Each x As Double In phys_x_minors_t
                    AddMinorLine(x, _yB, x, _yT)
                Next

                For Each y As Double In phys_y_minors_t
                    AddMinorLine(_xL, y, _xR, y)
                Next

                ' Zeichnen der Majorgitter
                For Each x As Double In phys_x_minors_b
                    AddMajorLine(x, _yB, x, _yT)
                Next

                For Each y As Double In phys_y_minors_b
                    AddMajorLine(_xL, y, _xR, y)
                Next

                ' Zeichnet den Rahmen und evtl. zusätzliche Achsen im Innenmodus

                If InnenBeschriftungY() Then
                    ' When the x range straddles zero, the vertical axis line is drawn at x = 0
                    ' inside the plot instead of at the left edge. The horizontal axis likewise
                    ' moves to y = 0 when the y range straddles zero.
                    AddAchsenLine(Phys_to_x(0), _yB, Phys_to_x(0), _yT)
                Else
                    AddAchsenLine(_xL, _yB, _xL, _yT)
                End If

                If InnenBeschriftungX() Then
                    AddAchsenLine(_xL, Phys_to_y(0), _xR, Phys_to_y(0))
                Else
                    AddAchsenLine(_xL, _yT, _xR, _yT)
                End If


            ElseIf x_Achse_zeichnen() Then
                AddAchsenLine(_xL, _yT, _xR, _yT)
            ElseIf y_Achse_zeichnen() Then
                AddAchsenLine(_xL, _yB, _xL, _yT)
            End If

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Walks the minor step from the first multiple at or above the range start up to the range
    ''' end. Each pixel position goes into the major list when its value is a multiple of the major
    ''' step, otherwise into the minor list. Example: a range of 0 to 10 with major step 1 and minor
    ''' step 0.2 gives majors at 0, 1, 2 and so on, and minors at 0.2, 0.4, 0.6 and so on.
    ''' </summary>
    Private Function RahmenGitterLinear_X(ByVal List_b As List(Of Double), _
                                          ByVal list_t As List(Of Double)) As Boolean
        Try

            Dim tick As Double = StartTeilung(Phys_x_min_ist, x_phys_t)
            ' Ticks are accumulated by repeated addition, so they carry rounding drift.
            ' IstMasterTeilung therefore compares with a tolerance.
            Do While tick <= Phys_x_max_ist

                Dim x = Phys_to_x(tick)
                If IstMasterTeilung(tick, x_phys_b) Then
                    List_b.Add(x)
                Else
                    list_t.Add(x)
                End If
                tick += x_phys_t
            Loop
            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same walk for the y axis. Pixel positions decrease as values grow, which does not matter for
    ''' filling the lists.
    ''' </summary>
    Private Function RahmenGitterLinear_Y(ByVal List_b As List(Of Double), _
                                          ByVal list_t As List(Of Double)) As Boolean
        Try

            Dim tick As Double = StartTeilung(Phys_y_min_ist, y_phys_t)

            Do While tick <= Phys_y_max_ist
                Dim y = Phys_to_y(tick)
                If IstMasterTeilung(tick, y_phys_b) Then
                    List_b.Add(y)
                Else
                    list_t.Add(y)
                End If

                tick += y_phys_t
            Loop

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works decade by decade, from 10^floor(log10 min) to 10^ceil(log10 max); a range of 3 to 2000
    ''' gives the decades 1, 10, 100 and 1000. LogLine_X filters each decade's lines to the plot
    ''' area. A NaN or non-positive bound returns False before any Log10 is taken.
    ''' </summary>
    Private Function RahmenGitterLogarithmisch_X(ByVal List_b As List(Of Double), ByVal list_t As List(Of Double)) As Boolean
        Try

            If Double.IsNaN(Phys_x_min_ist) OrElse Double.IsNaN(Phys_x_max_ist) OrElse _
               Phys_x_min_ist <= 0 OrElse Phys_x_max_ist <= 0 Then _
                Return False

            Dim x_min As Integer = CInt(Math.Floor(Math.Log10(Phys_x_min_ist)))
            Dim x_max As Integer = CInt(Math.Ceiling(Math.Log10(Phys_x_max_ist)))

            For x As Integer = x_min To x_max
                RahmenGitterDekade(Beschriftung_Log_x, Math.Pow(10, x), _
                    List_b, list_t, AddressOf LogLine_X)
            Next


            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Mirror of RahmenGitterLogarithmisch_X for the y axis, filtered by LogLine_Y.
    ''' </summary>
    Private Function RahmenGitterLogarithmisch_Y(ByVal List_b As List(Of Double), _
                                                 ByVal list_t As List(Of Double)) As Boolean
        Try


            If Double.IsNaN(Phys_y_min_ist) OrElse Double.IsNaN(Phys_y_max_ist) OrElse _
               Phys_y_min_ist <= 0 OrElse Phys_y_max_ist <= 0 Then _
                Return False

            Dim y_min As Integer = CInt(Math.Floor(Math.Log10(Phys_y_min_ist)))
            Dim y_max As Integer = CInt(Math.Ceiling(Math.Log10(Phys_y_max_ist)))
            For y As Integer = y_min To y_max
                RahmenGitterDekade(Beschriftung_Log_y, Math.Pow(10, y), _
                    List_b, list_t, AddressOf LogLine_Y)
            Next

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A line exactly on the left or right edge counts as inside.
    ''' </summary>
    Private Function LogLine_X(ByVal Phys_x As Double, ByRef x As Double) As Boolean
        x = Phys_to_x(Phys_x)
        Return x >= _xL AndAlso x <= _xR
    End Function

    ''' <summary>
    ''' Inside means between the top edge _yB and the bottom edge _yT, both included.
    ''' </summary>
    Private Function LogLine_Y(ByVal Phys_y As Double, ByRef y As Double) As Boolean
        y = Phys_to_y(Phys_y)
        Return y <= _yT AndAlso y >= _yB
    End Function

    ''' <summary>
    ''' Adds grid positions for the decade starting at Start, with the density given by
    ''' Beschriftung_Log. D1 places lines at 2 to 10 times Start, with majors at 5 and 10. D125
    ''' steps by 0.2 × Start up to 5 × Start and then by 0.5 × Start up to 10 × Start, with a major
    ''' at each whole multiple. The finest mode steps by 0.1 × Start from 0.2 to 10 times Start,
    ''' with a major every 0.5. LogLine drops positions outside the plot area.
    ''' </summary>
    Private Sub RahmenGitterDekade(ByVal Beschriftung_Log As enmLogarithmischeBeschritfung, _
                                   ByVal Start As Double, _
                                   ByVal List_b As List(Of Double), _
                                   ByVal list_t As List(Of Double), _
                                   ByVal LogLine As LogLineFunction)

        Dim p As Double
        Try


            Select Case Beschriftung_Log

                Case enmLogarithmischeBeschritfung.D1
                    For i As Int16 = 2 To 10
                        If i = 5 OrElse i = 10 Then
                            If LogLine(Start * i, p) Then List_b.Add(p)
                        Else
                            If LogLine(Start * i, p) Then list_t.Add(p)
                        End If

                    Next i
                Case enmLogarithmischeBeschritfung.D125
                    For i As Int16 = 2 To 50 Step 2
                        If i Mod 10 = 0 Then
                            If LogLine(Start * i / 10, p) Then List_b.Add(p)
                        Else
                            If LogLine(Start * i / 10, p) Then list_t.Add(p)
                        End If

                    Next
                    For i As Int16 = 55 To 100 Step 5
                        If i Mod 10 = 0 Then
                            If LogLine(Start * i / 10, p) Then List_b.Add(p)
                        Else
                            If LogLine(Start * i / 10, p) Then list_t.Add(p)
                        End If

                    Next i
                Case Else
                    For i As Int16 = 2 To 100
                        If i Mod 5 = 0 Then
                            If LogLine(Start * i / 10, p) Then List_b.Add(p)
                        Else
                            If LogLine(Start * i / 10, p) Then list_t.Add(p)
                        End If

                    Next i
            End Select
        Catch ex As Exception
            _LastException = ex
        End Try



    End Sub

    ''' <summary>
    ''' Axis lines use the control's Foreground brush and LiniendickeAchsen. The three Add…Line
    ''' helpers differ only in brush and thickness.
    ''' </summary>
    Private Sub AddAchsenLine(ByVal x1 As Double, _
                              ByVal y1 As Double, _
                              ByVal x2 As Double, _
                              ByVal y2 As Double)
        DiagrammCanvas.Children.Add(WPFKernel.clsDrawing.DrawLine(Me.Foreground, LiniendickeAchsen, x1, y1, x2, y2))
    End Sub

    Private Sub AddMajorLine(ByVal x1 As Double, _
                             ByVal y1 As Double, _
                             ByVal x2 As Double, _
                             ByVal y2 As Double)
        DiagrammCanvas.Children.Add(WPFKernel.clsDrawing.DrawLine(New SolidColorBrush(FarbeMajor), LiniendickeMajor, x1, y1, x2, y2))
    End Sub

    Private Sub AddMinorLine(ByVal x1 As Double, _
                             ByVal y1 As Double, _
                             ByVal x2 As Double, _
                             ByVal y2 As Double)
        DiagrammCanvas.Children.Add(WPFKernel.clsDrawing.DrawLine(New SolidColorBrush(FarbeMinor), LiniendickeMinor, x1, y1, x2, y2))
    End Sub

    ''' <summary>
    ''' An axis is drawn when autoscaling is on or the fixed range is non-empty. With Keine and min
    ''' equal to max, there is no scale to draw.
    ''' </summary>
    Private Function x_Achse_zeichnen() As Boolean
        Return AutoSkalierungX <> enmAutoScale.Keine OrElse Phys_x_max <> Phys_x_min
    End Function

    Private Function y_Achse_zeichnen() As Boolean
        Return AutoSkalierungY <> enmAutoScale.Keine OrElse Phys_y_max <> Phys_y_min
    End Function

    ''' <summary>
    ''' Chooses inner labelling for the x axis: the y range must contain zero, with both ends
    ''' farther than NullwertGrenze_y from it. It reads the Phys_y_min/Phys_y_max properties, not
    ''' the scaled range. Example: y from −5 to 20 gives a negative product with both ends well away
    ''' from zero, so the x axis and its labels move to y = 0.
    ''' </summary>
    Private Function InnenBeschriftungX() As Boolean
        Return Phys_y_max * Phys_y_min < 0 AndAlso Math.Abs(Phys_y_min) > NullwertGrenze_y _
                                           AndAlso Math.Abs(Phys_y_max) > NullwertGrenze_y
    End Function

    Private Function InnenBeschriftungY() As Boolean
        Return Phys_x_max * Phys_x_min < 0 AndAlso Math.Abs(Phys_x_min) > NullwertGrenze_x _
                                           AndAlso Math.Abs(Phys_x_max) > NullwertGrenze_x
    End Function

#End Region

#Region "Achsen zeichnen"

#Region "Lineare Achsen"

    ''' <summary>
    ''' Labels major ticks and draws short minor ticks below the bottom edge, using the same tick
    ''' walk as RahmenGitterLinear_X. In inner mode the minor ticks are left out, because the labels
    ''' sit on the y = 0 line instead.
    ''' </summary>
    Private Function AchseUntenZeichnen_Linear() As Boolean
        Try
            Dim tick_x As Double

            If x_Achse_zeichnen() Then
                tick_x = StartTeilung(Phys_x_min_ist, x_phys_t)
                Dim xpos As Double = Phys_to_x(tick_x)

                ' Both sides are rounded to 6 decimals, so the last tick is still drawn even when
                ' its accumulated position exceeds _xR only by rounding error.
                Do While Math.Round(xpos, 6) <= Math.Round(_xR, 6)
                    If IstMasterTeilung(tick_x, x_phys_b) Then
                        ZeichneSkalenwert_x(tick_x, Me.Foreground)
                    ElseIf Not InnenBeschriftungX() Then
                        AddMinorLine(xpos, _yT, xpos, _yT + AchsenMinorTick)
                    End If

                    tick_x += x_phys_t
                    xpos = Phys_to_x(tick_x)
                Loop
            End If

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Left-axis counterpart of AchseUntenZeichnen_Linear, with ticks pointing left from _xL.
    ''' </summary>
    Private Function AchseLinksZeichnen_linear() As Boolean
        Try
            ' Y-Achse zeichenen

            If y_Achse_zeichnen() Then
                Dim tick_y As Double = StartTeilung(Phys_y_min_ist, y_phys_t)
                Dim ypos As Double = Phys_to_y(tick_y)

                ' Pixel y shrinks as values grow, so the walk starts at the bottom edge and
                ' continues while the position is at or below the top edge _yB.
                Do While Math.Round(ypos, 6) >= Math.Round(_yB, 6)
                    If IstMasterTeilung(tick_y, y_phys_b) Then
                        ZeichneSkalenwert_y(tick_y, Me.Foreground)
                    ElseIf Not InnenBeschriftungY() Then
                        AddMinorLine(_xL, ypos, _xL - AchsenMinorTick, ypos)
                    End If

                    tick_y += y_phys_t
                    ypos = Phys_to_y(tick_y)
                Loop
            End If

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A leading space in Einheit becomes the separator between number and unit: " V" yields unit
    ''' "V" with separator " ", while "V" gets no separator. The number and unit are then formatted
    ''' by SyviNor.clsTools.FormatEinheit.
    ''' </summary>
    Private Function FormatEinheit(ByVal Phys As Double, ByVal Einheit As String, _
                                   ByVal NullGrenze As Double, ByVal UnzulPraeffix As String, _
                                   Optional SignifikanteStellen As Integer = 5) As String
        Dim s_Einheit As String
        Dim trenn As String

        If Left(Einheit, 1) = " " Then
            s_Einheit = Mid(Einheit, 2)
            trenn = " "
        Else
            trenn = ""
            s_Einheit = Einheit
        End If

        Return SyviNor.clsTools.FormatEinheit(Phys, s_Einheit, "", trenn, UnzulPraeffix, SignifikanteStellen, NullGrenze, 1)
    End Function

    ''' <summary>
    ''' Draws one labelled x tick. In inner mode it is a boxed label at y = 0 without a tick mark.
    ''' Otherwise it is a major tick below the bottom edge with a label under it, and both are left
    ''' out when a bottom-labelled vertical marker line is too close, so the marker's label takes
    ''' that place.
    ''' </summary>
    Private Sub ZeichneSkalenwert_x(ByVal Phys_x As Double, _
                                    ByVal Brush_b As Brush)
        Dim MajorLabel As FrameworkElement = Nothing


        If InnenBeschriftungX() Then
            MajorLabel = InnenAchsenBeschriftung_x(Phys_x, Brush_b, FormatX)
        Else
            Dim x = Phys_to_x(Phys_x)
            If KeineUeberlappung_x(x) Then
                AddMajorLine(x, _yT, x, _yT + AchsenMajorTick)
                MajorLabel = AchsenBeschriftung_x(Phys_x, Brush_b, FormatX)
            End If
        End If

        If MajorLabel IsNot Nothing Then
            DiagrammCanvas.Children.Add(MajorLabel)
        End If
    End Sub

    ''' <summary>
    ''' Left-axis counterpart of ZeichneSkalenwert_y's x version. It checks for overlap against
    ''' horizontal marker lines labelled on the left.
    ''' </summary>
    Private Sub ZeichneSkalenwert_y(ByVal Phys_y As Double, _
                                    ByVal Brush_b As Brush)
        Dim MajorLabel As FrameworkElement = Nothing

        If InnenBeschriftungY() Then
            MajorLabel = InnenAchsenBeschriftung_y(Phys_y, Brush_b, FormatY)
        Else
            Dim y = Phys_to_y(Phys_y)
            If KeineUeberlappung_y(y) Then
                AddMajorLine(_xL, y, _xL - AchsenMajorTick, y)
                MajorLabel = AchsenBeschriftung_y(Phys_y, Brush_b, FormatY)
            End If
        End If

        If MajorLabel IsNot Nothing Then
            DiagrammCanvas.Children.Add(MajorLabel)
        End If
    End Sub

    ''' <summary>
    ''' On a linear axis, values closer to zero than a millionth of the range count as zero for
    ''' formatting and inner labels; for a range of 0 to 10 that limit is 0.00001. Logarithmic axes
    ''' use 0.
    ''' </summary>
    Private ReadOnly Property NullwertGrenze_x() As Double
        Get
            If AchsenTypX = enmAchsenTyp.Linear Then
                Return (Phys_x_max_ist - Phys_x_min_ist) / 1000000
            Else
                Return 0
            End If
        End Get
    End Property

    Private ReadOnly Property NullwertGrenze_y() As Double
        Get
            If AchsenTypY = enmAchsenTyp.Linear Then
                Return (Phys_y_max_ist - Phys_y_min_ist) / 1000000
            Else
                Return 0
            End If
        End Get
    End Property

#End Region

#Region "Logarithmische Achsen"

    ''' <summary>
    ''' Labels the decades from floor(log10 min) to ceil(log10 max). Rounding the logarithm to 10
    ''' decimals first keeps a result such as 2.9999999999999996 from being floored to the decade
    ''' below.
    ''' </summary>
    Private Function AchseUntenZeichnen_Logaritmisch() As Boolean
        Try
            Dim x_min, x_max As Integer

            If x_Achse_zeichnen() Then
                x_min = CInt(Math.Floor(Math.Round(Math.Log10(Phys_x_min_ist), 10)))
                x_max = CInt(Math.Ceiling(Math.Round(Math.Log10(Phys_x_max_ist), 10)))

                For x As Integer = x_min To x_max
                    AchsenDekade_x(Math.Pow(10, x), Me.Foreground)
                Next
            End If

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Mirror of AchseUntenZeichnen_Logaritmisch for the left axis.
    ''' </summary>
    Private Function AchseLinksZeichnen_Logaritmisch() As Boolean
        Try

            If y_Achse_zeichnen() Then
                Dim y_min = CInt(Math.Floor(Math.Round(Math.Log10(Phys_y_min_ist), 10)))
                Dim y_max = CInt(Math.Ceiling(Math.Round(Math.Log10(Phys_y_max_ist), 10)))

                For y As Integer = y_min To y_max
                    AchsenDekade_y(Math.Pow(10, y), Me.Foreground)
                Next
            End If

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the labels and ticks of one decade on the bottom axis. D1 labels 10 × Start and ticks
    ''' 5 × Start. D125 labels 2, 5 and 10 times Start and ticks the other whole multiples. The
    ''' finest mode labels the whole multiples 2 to 10 and ticks the halves from 1.5 to 9.5. Ticks
    ''' use the major colour with the minor length.
    ''' </summary>
    Private Sub AchsenDekade_x(ByVal Start As Double, _
                             ByVal Brush_Achsen As Brush)
        Dim x As Double

        Try

            ' The decade start is labelled here only when it equals the range minimum, because
            ' every other decade value is labelled by the 10 × Start step of the decade below.
            ' Rounding to 6 decimals absorbs Math.Pow error, so a minimum of 100 matches 10^2.
            If Math.Round(Start, 6) = Math.Round(Phys_x_min_ist, 6) _
                AndAlso LogLine_X(Start, x) Then

                ZeichneSkalenwert_x(Start, Brush_Achsen)
            End If


            Dim phy As Double

            Select Case Beschriftung_Log_x
                Case enmLogarithmischeBeschritfung.D1
                    ' Die Beschriftung ist:
                    ' 1 > 10
                    For i As Int16 = 2 To 10
                        phy = Start * i
                        If i = 10 Then
                            If LogLine_X(phy, x) Then _
                                ZeichneSkalenwert_x(phy, Brush_Achsen)
                        ElseIf i = 5 Then
                            If LogLine_X(phy, x) Then _
                                AddMajorLine(x, _yT, x, _yT + AchsenMinorTick)
                        End If

                    Next i
                Case enmLogarithmischeBeschritfung.D125
                    ' Die Beschriftung ist:
                    ' 1 > 2 > 5 > 10
                    For i As Int16 = 2 To 10
                        phy = Start * i
                        Select Case i
                            Case 2, 5, 10
                                If LogLine_X(phy, x) Then _
                                    ZeichneSkalenwert_x(phy, Brush_Achsen)
                            Case Else
                                If LogLine_X(phy, x) Then _
                                    AddMajorLine(x, _yT, x, _yT + AchsenMinorTick)
                        End Select

                    Next i

                Case Else
                    ' Beschriftung ist
                    ' 1 > 1.5 > 2 > 2.5 > 3 > ...
                    For i As Int16 = 3 To 20
                        phy = Start * i / 2
                        If i Mod 2 = 0 Then
                            If LogLine_X(phy, x) Then _
                                ZeichneSkalenwert_x(phy, Brush_Achsen)
                        Else
                            If LogLine_X(phy, x) Then _
                                AddMajorLine(x, _yT, x, _yT + AchsenMinorTick)
                        End If
                    Next i
            End Select
        Catch ex As Exception
            _LastException = ex
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors AchsenDekade_x for the left axis, with ticks pointing left from _xL and the same
    ''' start-label rule against Phys_y_min_ist.
    ''' </summary>
    Private Sub AchsenDekade_y(ByVal Start As Double, _
                             ByVal Brush_Achsen As Brush)
        Dim y As Double
        Try

            If Math.Round(Start, 6) = Math.Round(Phys_y_min_ist, 6) _
                AndAlso LogLine_Y(Start, y) Then

                ZeichneSkalenwert_y(Start, Brush_Achsen)
            End If


            Dim phy As Double

            Select Case Beschriftung_Log_y
                Case enmLogarithmischeBeschritfung.D1
                    ' Die Beschriftung ist:
                    ' 1 > 10
                    For i As Int16 = 2 To 10
                        phy = Start * i
                        If i = 10 Then
                            If LogLine_Y(phy, y) Then _
                                ZeichneSkalenwert_y(phy, Brush_Achsen)
                        ElseIf i = 5 Then
                            If LogLine_Y(phy, y) Then _
                                AddMajorLine(_xL, y, _xL - AchsenMinorTick, y)
                        End If

                    Next i
                Case enmLogarithmischeBeschritfung.D125
                    ' Die Beschriftung ist:
                    ' 1 > 2 > 5 > 10
                    For i As Int16 = 2 To 10
                        phy = Start * i
                        Select Case i
                            Case 2, 5, 10
                                If LogLine_Y(phy, y) Then _
                                    ZeichneSkalenwert_y(phy, Brush_Achsen)
                            Case Else
                                If LogLine_Y(phy, y) Then _
                                    AddMajorLine(_xL, y, _xL - AchsenMinorTick, y)
                        End Select

                    Next i

                Case Else
                    ' Beschriftung ist
                    ' 1 > 1.5 > 2 > 2.5 > 3 > ...
                    For i As Int16 = 3 To 20
                        phy = Start * i / 2
                        If i Mod 2 = 0 Then
                            If LogLine_Y(phy, y) Then _
                                ZeichneSkalenwert_y(phy, Brush_Achsen)
                        Else
                            If LogLine_Y(phy, y) Then _
                                AddMajorLine(_xL, y, _xL - AchsenMinorTick, y)
                        End If
                    Next i
            End Select
        Catch ex As Exception
            _LastException = ex
        End Try
    End Sub

#End Region

#End Region

#Region "Kurven hinzufügen"

    ''' <summary>
    ''' Registers a curve; nothing is drawn until Zeichnen or ZeichneKurven runs. The return value
    ''' is the new number of curves, which is also the 1-based position of this one. The callback is
    ''' stored and queried again on every later redraw, not read just once.
    ''' </summary>
    Public Function AddKurve(ByVal FktWerte As KurvenWert, _
                             ByVal br As Brush, _
                             ByVal LinienDicke As Double, _
                             Optional ByVal StrokeDashArray As DoubleCollection = Nothing) As Integer
        Dim k As New stcKurven

        k.br = br
        k.LinienDicke = LinienDicke
        k.StrokeDashArray = StrokeDashArray
        k.FktWerte = FktWerte
        k.Tag = Nothing
        Kurven.Add(k)
        Return Kurven.Count
    End Function

    ''' <summary>
    ''' Overload for KurvenWert2. Tag is kept with the curve and handed to the callback on every
    ''' call.
    ''' </summary>
    Public Function AddKurve(ByVal FktWerte As KurvenWert2, _
                             ByVal Tag As Object, _
                             ByVal br As Brush, _
                             ByVal LinienDicke As Double, _
                             Optional ByVal StrokeDashArray As DoubleCollection = Nothing) As Integer
        Dim k As New stcKurven

        k.br = br
        k.LinienDicke = LinienDicke
        k.StrokeDashArray = StrokeDashArray
        k.FktWerte = FktWerte
        k.Tag = Tag
        Kurven.Add(k)
        Return Kurven.Count
    End Function

#End Region

#Region "Kurven löschen"

    ''' <summary>
    ''' Removes all curves. Grid, marker lines and user children stay, and the canvas keeps showing
    ''' the old curves until the next redraw.
    ''' </summary>
    Public Sub ClearKurven()
        Kurven.Clear()
    End Sub

#End Region

#Region "Kurven Zeichnen"

    ''' <summary>
    ''' Curves are drawn in registration order, so a later curve lies on top of an earlier one.
    ''' </summary>
    Private Function AddKurven() As Boolean
        Try
            For Each Kurve As stcKurven In Kurven
                AddPathGeometryKurve(Kurve.br, Kurve.LinienDicke, Kurve.FktWerte, Kurve.Tag, Kurve.StrokeDashArray)
            Next

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds one PathGeometry from the callback, asking for indices 0, 1, 2 and so on until it
    ''' returns False. The first mappable point starts the first figure. Each later point extends
    ''' the current PolyLineSegment when Verbinden is True; when it is False, the current figure is
    ''' closed and a new one starts at that point. Example: points A, B, C (Verbinden False), D give
    ''' two figures, A–B and C–D.
    ''' </summary>
    Private Function CreatePathGeometry(ByVal FktWerte As Object, _
                                        ByVal Tag As Object, _
                                        ByRef Kurve As PathGeometry) As Boolean

        Try

            Dim i As Integer
            Dim phys_x, phys_y, lastphys_x, lastphys_y As Double
            Dim verbinden As Boolean
            Dim pt As New Point

            ' NaN never compares equal, so the first point always passes the duplicate test below.
            lastphys_x = Double.NaN

            lastphys_y = Double.NaN

            Dim AlleKurvenpunkteNullwert As Boolean = True

            Dim myPathFigure As New PathFigure

            Dim myFigures As New PathFigureCollection

            Dim myPolyLinieSegment As PolyLineSegment = Nothing

            i = 0

            Dim weiter As Boolean

            Do

                If TypeOf FktWerte Is KurvenWert Then
                    weiter = CType(FktWerte, KurvenWert)(i, phys_x, phys_y, verbinden)
                Else
                    weiter = CType(FktWerte, KurvenWert2)(Tag, i, phys_x, phys_y, verbinden)
                End If


                If weiter Then
                    ' A point equal to the previous one in both coordinates is skipped, since it
                    ' would add no length to the line.
                    If phys_x <> lastphys_x OrElse phys_y <> lastphys_y Then
                        ' A NaN coordinate, such as a negative value produces on a logarithmic
                        ' axis, makes Phys_to_Point fail and the point is skipped. The next
                        ' mappable point then connects to the last drawn one if its Verbinden is
                        ' True.
                        If Phys_to_Point(phys_x, phys_y, pt) Then
                            If AlleKurvenpunkteNullwert Then
                                myPathFigure.StartPoint = pt
                                myPolyLinieSegment = New PolyLineSegment
                                AlleKurvenpunkteNullwert = False
                            Else
                                If verbinden Then
                                    myPolyLinieSegment.Points.Add(pt)
                                Else
                                    myPathFigure.Segments.Add(myPolyLinieSegment)
                                    myFigures.Add(myPathFigure)
                                    myPathFigure = New PathFigure
                                    myPolyLinieSegment = New PolyLineSegment
                                    myPathFigure.StartPoint = pt
                                End If

                            End If
                        End If

                        lastphys_x = phys_x
                        lastphys_y = phys_y
                    End If
                End If
                i += 1
            Loop While weiter

            ' The figure still open when the callback ends is completed here, after the figures
            ' closed inside the loop.
            myPathFigure.Segments.Add(myPolyLinieSegment)

            ' The figures collected in the loop come first and the last one is appended after
            ' them, so figure order follows point order.
            Kurve = New PathGeometry
            Kurve.Figures = myFigures
            Kurve.Figures.Add(myPathFigure)
            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Wraps the geometry in a Path on KurvenCanvas, where the canvas clip cuts it at the plot
    ''' frame.
    ''' </summary>
    Private Function AddPathGeometryKurve(ByVal br As Brush, _
                                 ByVal LinienDicke As Double, _
                                 ByVal FktWerte As Object, _
                                 ByVal Tag As Object, _
                                 ByVal StrokeDashArray As DoubleCollection) As Boolean

        Try

            Dim myPathGeometry As PathGeometry = Nothing


            If CreatePathGeometry(FktWerte, Tag, myPathGeometry) Then
                Dim myPath As New Shapes.Path()
                myPath.Data = myPathGeometry
                myPath.Stroke = br
                myPath.StrokeThickness = LinienDicke
                myPath.StrokeDashArray = GetDashArrayClone(StrokeDashArray)

                KurvenCanvas.Children.Add(myPath)
            End If

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

#End Region

#Region "Beschriftung zeichnen"

    ''' <summary>
    ''' Creates, but does not add, a label for an x value. By default it sits in the row under the
    ''' bottom axis, 8 + 2 = 10 pixels below the bottom edge; with Oben it goes above the top edge,
    ''' FontSize + 5 pixels up. SignifikanteStellen 0 selects the pixel-based digit count. The
    ''' result is Nothing when the format or the number text is empty.
    ''' </summary>
    Public Function AchsenBeschriftung_x(ByVal Phys_x As Double, _
                                         ByVal Brush_b As Brush, _
                                         Optional ByVal Format As String = "{0}", _
                                         Optional ByVal Oben As Boolean = False, _
                                         Optional ByVal SignifikanteStellen As Integer = 0) As TextBlock
        Try

            Dim x = Phys_to_x(Phys_x)
            ' IIf evaluates both branches; here both are plain arithmetic, so that has no side
            ' effect.
            Dim y As Double = CDbl(IIf(Oben, yB - Me.FontSize - 5, yT + AchsenMajorTick + 2))

            Return Beschriftung_x(Phys_x, Brush_b, x, y, Format, HorizontalAlignment.Center, VerticalAlignment.Top, SignifikanteStellen)

        Catch ex As Exception
            _LastException = ex
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Left of the plot, the label is right-aligned so it ends 4 pixels beyond the major tick. With
    ''' Rechts, it is left-aligned 4 pixels to the right of the plot.
    ''' </summary>
    Public Function AchsenBeschriftung_y(ByVal Phys_y As Double, _
                                         ByVal Brush_b As Brush, _
                                         Optional ByVal Format As String = "{0}", _
                                         Optional ByVal Rechts As Boolean = False, _
                                         Optional ByVal SignifikanteStellen As Integer = 0) As TextBlock

        Try
            Dim y = Phys_to_y(Phys_y)
            Dim x As Double = CDbl(IIf(Rechts, _xR + 4, _xL - AchsenMajorTick - 4))

            Dim ha As HorizontalAlignment = CInt(IIf(Rechts, HorizontalAlignment.Left, HorizontalAlignment.Right))

            Return Beschriftung_y(Phys_y, Brush_b, x, y, Format, ha, VerticalAlignment.Center, SignifikanteStellen)

        Catch ex As Exception
            _LastException = ex
            Return Nothing
        End Try
    End Function

#End Region

#Region "Vlinien und Hlinien"

    ''' <summary>
    ''' Stores a horizontal marker line at a y value. It is drawn on the next Zeichnen or
    ''' ZeichneKurven, and with autoscaling its value also widens the y range. A second call with
    ''' the same value replaces the first. MindestabstandBeschriftung 0 becomes FontSize, the pixel
    ''' distance within which the line hides left-axis labels. An empty Format draws the line
    ''' without a label.
    ''' </summary>
    Public Function HLinieZeichnen(ByVal br As Brush, _
                       ByVal LinienDicke As Double, _
                       ByVal Phys_y As Double, _
                       Optional ByVal Format As String = "{0}", _
                       Optional ByVal Rechts As Boolean = False, _
                       Optional ByVal StrokeDashArray As DoubleCollection = Nothing, _
                       Optional SignifikanteStellen As Integer = 5, _
                       Optional ByVal MindestabstandBeschriftung As Double = 0) As Boolean

        Try
            Dim HL As stcHLinie

            HL.br = br
            HL.Format = Format
            HL.Rechts = Rechts
            HL.Liniendicke = LinienDicke
            HL.StrokeDashArray = StrokeDashArray
            HL.SignifikanteStellen = SignifikanteStellen
            HL.MindestabstandBeschriftung = CDbl(IIf(MindestabstandBeschriftung = 0, Me.FontSize, MindestabstandBeschriftung))


            If HLinien.ContainsKey(Phys_y) Then
                HLinien(Phys_y) = HL
            Else
                HLinien.Add(Phys_y, HL)
            End If


            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Vertical counterpart of HLinieZeichnen, with two differences. By default the label goes
    ''' above the plot (Oben True), and a MindestabstandBeschriftung of 0 becomes
    ''' AbstandBeschriftungX instead of FontSize.
    ''' </summary>
    Public Function VLinieZeichnen(ByVal br As Brush, _
                       ByVal LinienDicke As Double, _
                       ByVal Phys_x As Double, _
                       Optional ByVal Format As String = "{0}", _
                       Optional ByVal Oben As Boolean = True, _
                       Optional ByVal StrokeDashArray As DoubleCollection = Nothing, _
                       Optional SignifikanteStellen As Integer = 5, _
                       Optional ByVal MindestabstandBeschriftung As Double = 0) As Boolean

        Try
            Dim VL As stcVLinie
            VL.br = br
            VL.Format = Format
            VL.Oben = Oben

            VL.Liniendicke = LinienDicke

            VL.StrokeDashArray = StrokeDashArray

            VL.SignifikanteStellen = SignifikanteStellen

            VL.MindestabstandBeschriftung = CDbl(IIf(MindestabstandBeschriftung = 0, AbstandBeschriftungX, MindestabstandBeschriftung))

            If VLinien.ContainsKey(Phys_x) Then
                VLinien(Phys_x) = VL
            Else
                VLinien.Add(Phys_x, VL)
            End If


            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the stored horizontal lines across the full plot width, skipping values whose pixel
    ''' position falls outside the plot area. Each label is drawn in the line's own brush through
    ''' AchsenBeschriftung_y.
    ''' </summary>
    Private Function AddHLinien() As Boolean
        Dim y As Double

        Try
            For Each p As KeyValuePair(Of Double, stcHLinie) In HLinien
                With p.Value
                    y = Phys_to_y(p.Key)
                    If y <= yT And y >= yB Then
                        DiagrammCanvas.Children.Add(WPFKernel.clsDrawing.DrawLine(.br, .Liniendicke, xL, y, xR, y, GetDashArrayClone(.StrokeDashArray)))

                        ' Die Linie wird beschriftet
                        If Not String.IsNullOrEmpty(.Format) Then
                            Dim label As TextBlock = AchsenBeschriftung_y(p.Key, .br, .Format, .Rechts, .SignifikanteStellen)

                            If label IsNot Nothing Then
                                DiagrammCanvas.Children.Add(label)
                            End If
                        End If

                    End If
                End With
            Next

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the stored vertical lines from the bottom edge to the top edge, with the same in-range
    ''' test and labelling as AddHLinien.
    ''' </summary>
    Private Function AddVLinien() As Boolean
        Dim x As Double

        Try
            For Each p As KeyValuePair(Of Double, stcVLinie) In VLinien

                With p.Value
                    x = Phys_to_x(p.Key)
                    If x <= xR And x >= xL Then
                        DiagrammCanvas.Children.Add(WPFKernel.clsDrawing.DrawLine(.br, .Liniendicke, x, yT, x, yB, GetDashArrayClone(.StrokeDashArray)))

                        If Not String.IsNullOrEmpty(.Format) Then
                            Dim Label As TextBlock = AchsenBeschriftung_x(p.Key, .br, .Format, .Oben, .SignifikanteStellen)

                            If Label IsNot Nothing Then
                                DiagrammCanvas.Children.Add(Label)
                            End If
                        End If

                    End If
                End With
            Next


            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False when a vertical marker line labelled below the plot lies within its
    ''' MindestabstandBeschriftung of pixel x. Example: with the default of 80 px, a marker at pixel
    ''' 300 hides axis labels from pixel 220 through 380.
    ''' </summary>
    Private Function KeineUeberlappung_x(ByVal x As Double) As Boolean
        Dim xLinie As Double

        For Each p As KeyValuePair(Of Double, stcVLinie) In VLinien

            With p.Value
                If Not p.Value.Oben Then
                    xLinie = Phys_to_x(p.Key)

                    If Math.Abs(x - xLinie) <= .MindestabstandBeschriftung Then
                        Return False
                    End If
                End If
            End With

        Next

        Return True

    End Function

    ''' <summary>
    ''' Same test against horizontal lines labelled left of the plot. Their default distance is
    ''' FontSize.
    ''' </summary>
    Private Function KeineUeberlappung_y(ByVal y As Double) As Boolean
        Dim yLinie As Double

        For Each p As KeyValuePair(Of Double, stcHLinie) In HLinien
            With p.Value
                If Not p.Value.Rechts Then
                    yLinie = Phys_to_y(p.Key)

                    If Math.Abs(y - yLinie) <= .MindestabstandBeschriftung Then
                        Return False
                    End If
                End If
            End With
        Next

        Return True

    End Function

#End Region

#End Region

#Region "Private Methoden"

#Region "Mapping Methoden"
    '
    '   
    ' Gibt die Punktkoordinaten als True zurück, sofern sie im Diagrammscope liegen, andernfalls wird False zurückgeliefert, falls eine der beiden Achsen nicht liegt.
    '
    Private Function Phys_to_Point(ByVal Phys_x As Double, _
                                   ByVal Phys_y As Double, _
                                   ByRef pt As Point) As Boolean
        Dim x = Phys_to_x(Phys_x)

        Dim y = Phys_to_y(Phys_y)

        ' Only NaN rejects a point here. An infinite coordinate, such as Log10(0) produces on a
        ' logarithmic axis, still passes.
        If Double.IsNaN(x) OrElse Double.IsNaN(y) Then
            Return False
        Else
            pt = New Point(x, y)
            Return True
        End If

    End Function
    '
    ' Eigenschaft: x_to_Phsy
    '   bei gegebener x-Koordinate, liefert die Eigenschaft den entsprechenden Wert der x-Achse
    '   im physikalischen Maßstab zurück. Dieser wird in Abhängigkeit des 
    '   Achsentyps(enmAchsentyp) als geometrisch oder logarithmischer-** Maßstab 
    '   interpretiert 
    Public Function x_to_Phys(ByVal x As Double) As Double
        ' Inverse of Phys_to_x. Linear mode adds pixels times rx to the minimum; logarithmic mode
        ' does the same in Log10 units and raises 10 to the result. Example: a range of 0 to 10
        ' over 500 px gives rx = 0.02, so pixel _xL + 250 maps to 5.
        Try
            If AchsenTypX = enmAchsenTyp.Linear Then
                Return Phys_x_min_ist + (x - _xL) * rx
            Else
                Return 10 ^ (Log_x_min + (x - _xL) * rx)
            End If
        Catch ex As Exception
            _LastException = ex
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Example for a logarithmic axis from 1 to 1000 over 600 px: rx = 3/600 = 0.005, so 10 maps to
    ''' _xL + (1 − 0)/0.005 = _xL + 200.
    ''' </summary>
    Public Function Phys_to_x(ByVal Phys_x As Double) As Double
        Try
            If AchsenTypX = enmAchsenTyp.Linear Then
                Return _xL + (Phys_x - Phys_x_min_ist) / rx
            Else
                Return _xL + (Math.Log10(Phys_x) - Log_x_min) / rx
            End If
        Catch ex As Exception
            _LastException = ex
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Linear: the top edge _yB holds the maximum, and values fall by ry per pixel downward.
    ''' Logarithmic: the bottom edge _yT holds the minimum, and values rise upward. Both describe
    ''' the same orientation.
    ''' </summary>
    Public Function y_to_Phys(ByVal y As Double) As Double
        Try
            If AchsenTypY = enmAchsenTyp.Linear Then
                Return Phys_y_max_ist - (y - _yB) * ry
            Else
                Return 10 ^ (Log_y_min + (_yT - y) * ry)
            End If
        Catch ex As Exception
            _LastException = ex
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Example for a linear axis from 0 to 100 over 315 px with _yB = 25: ry = 100/315, so 100 maps
    ''' to 25 and 0 maps to 25 + 315 = 340, the bottom edge.
    ''' </summary>
    Public Function Phys_to_y(ByVal Phys_y As Double) As Double
        Try
            If AchsenTypY = enmAchsenTyp.Linear Then
                Return _yB + (Phys_y_max_ist - Phys_y) / ry
            Else
                Return _yT - (Math.Log10(Phys_y) - Log_y_min) / ry
            End If
        Catch ex As Exception
            _LastException = ex
            Return 0
        End Try
    End Function



    ''' <summary>
    ''' Sets the range in effect for the x axis. Keine copies Phys_x_min/Phys_x_max. Otherwise it
    ''' starts from the bounds stored by AchsenSkalieren, widens them with every curve point and
    ''' every vertical marker value, and lets SetScaleValue apply the mode. Without any curve or
    ''' marker, or when nothing lowered the unset minimum, the Phys_x_min/Phys_x_max properties are
    ''' used instead.
    ''' </summary>
    Private Function PhysMinMaxWerteX(ByVal ScaleMode As enmAutoScale) As Boolean
        Dim n As Integer
        Dim t, t_y As Double

        Try
            ' __________________
            ' Kurven ermitteln
            ' Gleichzeitig wird in Abhängigkeit der enmAutoskalierung der x-Wert Maximalwert
            ' ermittelt

            Dim minset As Boolean
            Dim Verbinden As Boolean

            If ScaleMode = enmAutoScale.Keine Then
                ' Kein Max- und Minwert ermittelt

                Phys_x_min_ist = Phys_x_min
                Phys_x_max_ist = Phys_x_max
            Else


                If Kurven.Count = 0 AndAlso VLinien.Count = 0 Then
                    Return SetScaleValue(ScaleMode, Phys_x_min, Phys_x_max, AchsenTypX, Phys_x_min_ist, Phys_x_max_ist)
                End If

                Dim x_min As Double = _Phys_xmin
                Dim x_max As Double = _Phys_xmax

                For Each k As stcKurven In Kurven
                    n = 0
                    ' Each curve's callback runs from index 0 until it returns False. The whole
                    ' data set is therefore read once per autoscaled axis, in addition to the
                    ' drawing pass.
                    Do
                        If TypeOf k.FktWerte Is KurvenWert Then
                            minset = CType(k.FktWerte, KurvenWert)(n, t, t_y, Verbinden)
                        Else
                            minset = CType(k.FktWerte, KurvenWert2)(k.Tag, n, t, t_y, Verbinden)
                        End If
                        If minset Then
                            If t < x_min Then x_min = t
                            If t > x_max Then x_max = t
                            n = n + 1
                        End If
                    Loop While minset

                Next k

                For Each p As KeyValuePair(Of Double, stcVLinie) In VLinien
                    t = p.Key
                    If t < x_min Then x_min = t
                    If t > x_max Then x_max = t
                    n = n + 1
                Next

                ' Double.MaxValue here means no point and no marker lowered the minimum, so there
                ' is no data-derived range.
                If x_min <> Double.MaxValue Then
                    ' Min und -Max Werte 
                    Return SetScaleValue(ScaleMode, x_min, x_max, AchsenTypX, Phys_x_min_ist, Phys_x_max_ist)

                End If

                Return SetScaleValue(ScaleMode, Phys_x_min, Phys_x_max, AchsenTypX, Phys_x_min_ist, Phys_x_max_ist)

            End If

            Return True

        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Mirror of PhysMinMaxWerteX, using the y coordinates of the curve points and the horizontal
    ''' marker values.
    ''' </summary>
    Private Function PhysMinMaxWerteY(ByVal ScaleMode As enmAutoScale) As Boolean
        Dim n As Integer
        Dim t_x, t As Double

        Try
            ' __________________
            ' Kurven ermitteln
            ' Gleichzeitig wird in Abhängigkeit der enmAutoskalierung der y-Wert Maximalwert
            ' ermittelt


            Dim minset As Boolean
            Dim Verbinden As Boolean

            If ScaleMode = enmAutoScale.Keine Then
                ' Kein Max- und Minwert ermittelt

                Phys_y_min_ist = Phys_y_min
                Phys_y_max_ist = Phys_y_max
            Else


                If Kurven.Count = 0 AndAlso HLinien.Count = 0 Then
                    Return SetScaleValue(ScaleMode, Phys_y_min, Phys_y_max, AchsenTypY, Phys_y_min_ist, Phys_y_max_ist)
                End If

                Dim y_min As Double = _Phys_ymin
                Dim y_max As Double = _Phys_ymax

                For Each k As stcKurven In Kurven
                    n = 0
                    Do
                        If TypeOf k.FktWerte Is KurvenWert Then
                            minset = CType(k.FktWerte, KurvenWert)(n, t_x, t, Verbinden)
                        Else
                            minset = CType(k.FktWerte, KurvenWert2)(k.Tag, n, t_x, t, Verbinden)
                        End If
                        If minset Then
                            If t < y_min Then y_min = t
                            If t > y_max Then y_max = t

                            n = n + 1
                        End If
                    Loop While minset

                Next k

                For Each p As KeyValuePair(Of Double, stcHLinie) In HLinien
                    t = p.Key
                    If t < y_min Then y_min = t
                    If t > y_max Then y_max = t
                    n = n + 1
                Next

                If y_min <> Double.MaxValue Then
                    ' Min und -Max Werte
                    Return SetScaleValue(ScaleMode, y_min, y_max, AchsenTypY, Phys_y_min_ist, Phys_y_max_ist)
                End If

                Return SetScaleValue(ScaleMode, Phys_y_min, Phys_y_max, AchsenTypY, Phys_y_min_ist, Phys_y_max_ist)

            End If

            Return True

        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes the range for one mode into p_min/p_max; when callers pass the Phys_*_ist properties
    ''' ByRef, VB copies the results back after the call. Examples with data from 12 to 37:
    ''' Genaue_Grenzen keeps 12 to 37, Rand_5_Prozent gives 10.75 to 38.25, Runden_1 gives 10 to 40,
    ''' and Symetrisch gives −37 to 37.
    ''' </summary>
    Private Function SetScaleValue(ByVal ScaleMode As enmAutoScale, _
                                   ByVal Min As Double, _
                                   ByVal Max As Double, _
                                   ByVal AchsenTyp As enmAchsenTyp, _
                                   ByRef p_min As Double, _
                                   ByRef p_max As Double) As Boolean
        Dim x As Integer

        Try
            Select Case ScaleMode
                Case Diagramm.enmAutoScale.Genaue_Grenzen

                    p_min = Min
                    p_max = Max

                Case Diagramm.enmAutoScale.Rand_5_Prozent

                    AutoScaleProzent(5, Min, Max, AchsenTyp, p_min, p_max)

                Case Diagramm.enmAutoScale.Rand_10_Prozent

                    AutoScaleProzent(10, Min, Max, AchsenTyp, p_min, p_max)

                Case Diagramm.enmAutoScale.Runden_1

                    p_max = Signifikant_max(Max)

                    p_min = Signifikant_min(Min)

                Case Diagramm.enmAutoScale.Runden_2_5_10

                    p_max = SyviNor.clsMathe.Runden_2_5_10_max(Max, x)

                    p_min = SyviNor.clsMathe.Runden_2_5_10_min(Min, x)

                Case Diagramm.enmAutoScale.Runden_10

                    p_max = SyviNor.clsMathe.Runden_10_max(Max)

                    p_min = SyviNor.clsMathe.Runden_10_min(Min)

                Case Diagramm.enmAutoScale.Symetrisch

                    p_max = Math.Max(Math.Abs(Min), Math.Abs(Max))

                    p_min = -p_max

            End Select

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Linear: widens both ends by Prozent percent of the span, but a lower bound that would change
    ''' sign becomes 0 instead. Example at 5 %: 2 to 102 gives x = 5, a maximum of 107 and a minimum
    ''' of 0, since 2 − 5 is negative. Logarithmic: the widening is done on the Log10 values, so at
    ''' 10 % the range 1 to 1000 becomes 10^−0.3 to 10^3.3, about 0.5 to 1995.
    ''' </summary>
    Private Sub AutoScaleProzent(ByVal Prozent As Double, _
                                 ByVal Min As Double, _
                                 ByVal Max As Double, _
                                 ByVal AchsenTyp As enmAchsenTyp, _
                                 ByRef Phys_min As Double, _
                                 ByRef Phys_max As Double)

        Dim x As Double

        If AchsenTyp = enmAchsenTyp.Linear Then

            ' x-Grenze in Abhängigkeit des Achsentyps

            x = Prozent * (Max - Min) / 100
            Phys_max = Max + x

            ' Math.Sign(0) is 0, so a minimum of exactly 0 also stays at 0.
            Phys_min = If(Math.Sign(Min) = Math.Sign(Min - x), Min - x, 0)

        Else

            Dim xl As Double = Math.Log10(Min)
            Dim xh As Double = Math.Log10(Max)

            x = Prozent * (xh - xl) / 100

            Phys_max = Math.Pow(10, xh + x)

            Phys_min = Math.Pow(10, xl - x)

        End If


    End Sub

    ''' <summary>
    ''' Rounds a positive number up to one significant digit. fak scales the leading digit into the
    ''' units place, Ceiling rounds it up, and dividing by fak restores the magnitude. Example: 37
    ''' gives Log10 ≈ 1.57, Ceiling 2, fak 10^−1, 3.7 rounded up to 4, result 40; 150 gives fak 0.01
    ''' and 200. Zero is returned unchanged.
    ''' </summary>
    Public Shared Function Signifikant_max(ByVal Zahl As Double) As Double
        Try

            Dim fak As Double

            If Zahl = 0 Then
                Return Zahl
            ElseIf Zahl > 0 Then
                ' Faktor bestimmmen, um zwei Stellen genauigkeit zu erhalten
                fak = 10 ^ CInt(1 - Math.Ceiling(Math.Log10(Zahl)))
                ' Das Ergebnis auf zwei Stellen aufrunden
                Return Math.Ceiling(Zahl * fak) / fak

            Else '  Zahl kleiner 0
                ' Faktor bestimmmen, um zwei Stellen genauigkeit zu erhalten
                fak = 10 ^ CInt(1 - Math.Ceiling(Math.Log10(-Zahl)))
                ' Das Ergebnis auf zwei Stellen abrunden
                Return Math.Floor(Zahl * fak) / fak

            End If
        Catch ex As Exception
            _LastException = ex
            Return Zahl
        End Try
    End Function

    ''' <summary>
    ''' Counterpart of Signifikant_max that rounds a positive number down to one significant digit:
    ''' 37 becomes 30 and 150 becomes 100.
    ''' </summary>
    Public Shared Function Signifikant_min(ByVal Zahl As Double) As Double
        Try

            Dim fak As Double

            If Zahl = 0 Then
                Return Zahl
            ElseIf Zahl > 0 Then
                ' Faktor bestimmmen, um zwei Stellen genauigkeit zu erhalten
                fak = 10 ^ CInt(1 - Math.Ceiling(Math.Log10(Zahl)))
                ' Das Ergebnis auf zwei Stellen abrunden
                Return Math.Floor(Zahl * fak) / fak

            Else ' Zahl kleiner 0

                ' Faktor bestimmmen, um zwei Stellen genauigkeit zu erhalten
                fak = 10 ^ CInt(1 - Math.Ceiling(Math.Log10(-Zahl)))
                ' Das Ergebnis auf zwei Stellen aufrunden
                Return Math.Ceiling(Zahl * fak) / fak

            End If
        Catch ex As Exception
            _LastException = ex
            Return Zahl
        End Try
    End Function

#End Region

#Region "Physikalische Teilung der Achsen"
    '
    ' Funktion: AchsenTeilung
    '   Die Funktion berechnet
    '   1. die physikalischen Skalen mit Hilfe der Funktion Teilung125 aus
    '   2. die Anzahl der Teilstriche der physikalischen Skalen
    '   Sie liefert True, falls die Teilungen fehlerfrei verläuft, andernfalls wird
    '   False zurückgegeben.
    Public Function xTeilung(ByVal Width As Double) As Boolean

        'X-Diagrammwerte zur Ermittlung des physikalische Maßstabes
        AchsenWidth = Width - Rahmen.Left - Rahmen.Right
        ' With default margins and a 600 px wide control, AchsenWidth is 600 − 60 − 25 = 515, _xL
        ' is 60 and _xR is 575. PhysMinMaxWerteX must set the range before the division that
        ' follows, because rx is derived from it.
        _xL = Rahmen.Left
        _xR = _xL + AchsenWidth
        ' Rechte Grenze (resp. Höhe) Achse berechnen
        PhysMinMaxWerteX(AutoSkalierungX)

        If AchsenTypX = enmAchsenTyp.Linear Then
            Return xTeilung_Linear()
        Else
            Return xTeilung_Logarithmisch()
        End If
    End Function

    Public Function yTeilung(ByVal Height As Double) As Boolean
        AchsenHeight = Height - Rahmen.Top - Rahmen.Bottom
        ' _yB takes the top margin, so it is the plot's top pixel edge. For a 400 px high control
        ' with default margins, AchsenHeight is 315 and _yT is 340.
        _yB = Rahmen.Top
        _yT = _yB + AchsenHeight

        PhysMinMaxWerteY(AutoSkalierungY)

        If AchsenTypY = enmAchsenTyp.Linear Then
            Return yTeilung_Linear()
        Else
            Return yTeilung_Logarithmisch()
        End If
    End Function

    Public Function xTeilung_Linear() As Boolean
        Try

            ' Example: a range of 0 to 10 over 515 px gives rx ≈ 0.0194. Then 0.0194 × 80 ≈ 1.55
            ' units is the span that keeps labels AbstandBeschriftungX apart, which Teilung125
            ' turns into a major step of 1 and a minor step of 0.2.
            rx = (Phys_x_max_ist - Phys_x_min_ist) / AchsenWidth

            ' A zero range counts as success with an unscaled axis. A reversed range, where the
            ' maximum is below the minimum, returns False.
            If rx <= 0 Then Return rx = 0

            Return Teilung125(rx * AbstandBeschriftungX, x_phys_b, x_phys_t, UnterteilungX)

        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    Public Function yTeilung_Linear() As Boolean
        Try

            ry = (Phys_y_max_ist - Phys_y_min_ist) / AchsenHeight

            If ry <= 0 Then Return ry = 0

            Return Teilung125(ry * AbstandBeschriftungY, y_phys_b, y_phys_t, UnterteilungY)

        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    Public Function xTeilung_Logarithmisch() As Boolean
        Try


            ' A non-positive bound cannot be placed on a logarithmic axis. In that case the method
            ' returns True only if both bounds are equal, and rx and Log_x_min keep their earlier
            ' values.
            If Phys_x_max_ist <= 0 OrElse Phys_x_min_ist <= 0 Then Return Phys_x_max_ist = Phys_x_min_ist

            rx = (Math.Log10(Phys_x_max_ist) - Math.Log10(Phys_x_min_ist)) / AchsenWidth
            Log_x_min = Math.Log10(Phys_x_min_ist)

            If rx <= 0 Then Return rx = 0

            ' On a logarithmic axis the product is the number of decades per label spacing, which
            ' only selects a labelling density. Example: 1 to 1000 over 515 px gives rx ≈ 0.00583
            ' and d ≈ 0.47, which selects D125.
            Return LogTeilung125(rx * AbstandBeschriftungX, _
                    Beschriftung_Log_x, UnterteilungX)

        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    Public Function yTeilung_Logarithmisch() As Boolean
        Try


            If Phys_y_max_ist <= 0 OrElse Phys_y_min_ist <= 0 Then Return Phys_y_max_ist = Phys_y_min_ist

            ry = (Math.Log10(Phys_y_max_ist) - Math.Log10(Phys_y_min_ist)) / AchsenHeight
            Log_y_min = Math.Log10(Phys_y_min_ist)

            If ry <= 0 Then Return ry = 0


            Return LogTeilung125(ry * AbstandBeschriftungY, _
                    Beschriftung_Log_y, UnterteilungY)

        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    '
    ' Funktion: Teilung125
    '   berechnet die große Teilung t1 und die kleine Teilung t2 der physikalischen
    '   Achsen nach dem 1-2-5-Prinzip
    '
    Private Function Teilung125(ByVal d As Double, _
                                 ByRef b As Double, _
                                 ByRef t As Double, _
                                 ByVal Unterteilung As Double) As Boolean
        Try

            ' b becomes the power of ten at or below |d| (Int rounds down), then rises to 2 or 5
            ' times that where d allows, so b is the largest 1-2-5 value not above d. The minor
            ' step t is a fifth of b, a quarter in the 2 case, or Unterteilung when that is set.
            ' Examples: d = 1.6 gives b = 1, t = 0.2; d = 3.2 gives b = 2, t = 0.5; d = 0.16 gives
            ' b = 0.1, t = 0.02.
            b = 10 ^ Int(Math.Log10(Math.Abs(d)))

            If d >= 5 * b Then

                b = 5 * b
                If Unterteilung = 0 Then
                    t = b / 5
                Else
                    t = Unterteilung
                End If

            ElseIf d >= 2 * b Then

                b = 2 * b
                If Unterteilung = 0 Then
                    t = b / 4
                Else
                    t = Unterteilung
                End If

            Else

                If Unterteilung = 0 Then
                    t = b / 5
                Else
                    t = Unterteilung
                End If

            End If

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

    Private Function LogTeilung125(ByVal d As Double, _
                                     ByRef Beschriftung_Log As enmLogarithmischeBeschritfung, _
                                     ByVal Unterteilung As Double) As Boolean
        Try

            ' Unterteilung, when set, replaces the computed decades per label. Above 0.5, only
            ' decades are labelled; below 0.15, the finest labelling is used; anything in between
            ' uses 1-2-5.
            If Unterteilung > 0 Then d = Unterteilung

            If d > 0.5 Then
                Beschriftung_Log = enmLogarithmischeBeschritfung.D1
            ElseIf d < 0.15 Then
                Beschriftung_Log = enmLogarithmischeBeschritfung.D123456789
            Else
                Beschriftung_Log = enmLogarithmischeBeschritfung.D125
            End If

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function

    '
    ' Funktion: NextTeilung125 
    '  berechnet die Zahl nach t auf der nach dem 125-Prinzip 
    '

    Private Function NextTeilung125(ByVal t As Double) As Double
        ' For a positive t, returns the next 1-2-5 value above it: 3 gives 5 and 7 gives 10. For a
        ' negative t, returns the 1-2-5 value toward zero: −3 gives −2 and −7 gives −5. Zero stays
        ' 0.
        Dim x As Double

        If t > 0 Then
            x = 10 ^ Int(Math.Log10(t))
            If t > 5 * x Then
                Return 10 * x
            ElseIf t > 2 * x Then
                Return 5 * x
            Else
                Return 2 * x
            End If

        ElseIf t < 0 Then

            x = -10 ^ Int(Math.Log10(-t))
            If t < 5 * x Then
                Return 5 * x
            ElseIf t < 2 * x Then
                Return 2 * x
            Else
                Return x
            End If

        Else

            Return 0

        End If

    End Function

    '
    ' Funktion: StartTeilung
    '   berechnet die erste Teilung t1 der physikalischen Achsen, welche größer oder
    '   gleich dem Beginn z_min des Diagramms ist
    '
    Private Function StartTeilung(ByVal z_min As Double, _
                                   ByVal t As Double) As Double
        Dim x As Double

        ' Rounds the range start up to a multiple of t. Int rounds toward negative infinity, so
        ' negative starts work too. Examples with t = 0.2: 0.3 gives 0.4, −0.3 gives −0.2, and a
        ' start that is already a multiple is returned unchanged.
        x = t * Int(z_min / t)

        If x >= z_min Then

            Return z_min

        Else

            Return (x + t)

        End If

    End Function

    Private Function IstMasterTeilung(ByVal z As Double, _
                                      ByVal t As Double) As Boolean
        ' CInt rounds z/t to the nearest integer. The remainder is taken relative to t and rounded
        ' to 6 decimals, so an accumulated error below about 5e−7 of a step still counts as a
        ' multiple. Example: z = 3.0000000000000004 with t = 1 is a multiple; z = 0.2 with t = 1
        ' is not.
        Return Math.Round(Math.Abs(z - t * CInt(z / t)) / t, 6) = 0
    End Function

#End Region


#Region "User Child Objekte zeichnen"

    Public Sub ClearChilds()
        ClearChildsBefore()
        ClearChildsAfter()
    End Sub

    Public Sub ClearChildsBefore()
        UserChildsBefore.Clear()
    End Sub

    ''' <summary>
    ''' Besides the after-children, this also removes all horizontal and vertical marker lines.
    ''' </summary>
    Public Sub ClearChildsAfter()
        UserChildsAfter.Clear()
        HLinien.Clear()
        VLinien.Clear()
    End Sub

    ''' <summary>
    ''' The element is added to DiagrammCanvas on each full redraw, below the grid. The caller
    ''' positions it in the canvas pixel space, for example using xL, yB and Phys_to_x.
    ''' </summary>
    Public Sub AddChildBefore(ByVal Child As FrameworkElement)
        UserChildsBefore.Add(Child)
    End Sub

    Public Sub AddChildAfter(ByVal Child As FrameworkElement)
        UserChildsAfter.Add(Child)
    End Sub

    ''' <summary>
    ''' Adds the elements in list order. Because a WPF element can have only one parent, this
    ''' depends on the callers having removed them from DiagrammCanvas beforehand, as _Zeichnen and
    ''' ZeichneKurven do.
    ''' </summary>
    Private Function AddUserChilds(ByVal UserChilds As List(Of FrameworkElement)) As Boolean
        Try
            For Each Child In UserChilds
                DiagrammCanvas.Children.Add(Child)
            Next
            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

#End Region

#Region "Fadenkreuz"



    Private Property Fadenkreuz_Phys_x_manuell() As Boolean
        Get
            Return _Fadenkreuz_Phys_x_manuell
        End Get
        Set(ByVal value As Boolean)
            _Fadenkreuz_Phys_x_manuell = value
        End Set
    End Property

    Private Property Fadenkreuz_Phys_y_manuell() As Boolean
        Get
            Return _Fadenkreuz_Phys_y_manuell
        End Get
        Set(ByVal value As Boolean)
            _Fadenkreuz_Phys_y_manuell = value
        End Set
    End Property

    ''' <summary>
    ''' The setter marks the value as set from code. The getter clamps a stored value into the
    ''' current range; with no stored value, it returns the value at the plot centre and clears the
    ''' code flag.
    ''' </summary>
    Public Property Fadenkreuz_Phys_x() As Double?
        Set(ByVal value As Double?)
            _Fadenkreuz_Phys_x = value
            Fadenkreuz_Phys_x_manuell = True
        End Set
        Get
            If Not _Fadenkreuz_Phys_x.HasValue Then
                _Fadenkreuz_Phys_x_manuell = False
                Return x_to_Phys((xL + xR) / 2)
            Else
                Return Math.Min(Math.Max(_Fadenkreuz_Phys_x.Value, Phys_x_min_ist), Phys_x_max_ist)
            End If

        End Get
    End Property

    ''' <summary>
    ''' Pixel position of the vertical crosshair line, clamped to the plot edges. It sits in the
    ''' centre when no value is stored.
    ''' </summary>
    Private ReadOnly Property Fadenkreuz_x() As Double
        Get
            If Not _Fadenkreuz_Phys_x.HasValue Then
                Return (xL + xR) / 2
            Else
                Return Math.Min(Math.Max(Phys_to_x(Fadenkreuz_Phys_x.Value), xL), xR)
            End If
        End Get
    End Property

    ''' <summary>
    ''' y counterpart of Fadenkreuz_Phys_x, clamped to Phys_y_min_ist and Phys_y_max_ist.
    ''' </summary>
    Public Property Fadenkreuz_Phys_y() As Double?
        Set(ByVal value As Double?)
            _Fadenkreuz_Phys_y = value
            Fadenkreuz_Phys_y_manuell = True
        End Set
        Get
            If Not _Fadenkreuz_Phys_y.HasValue Then
                _Fadenkreuz_Phys_y_manuell = False
                Return y_to_Phys((yT + yB) / 2)
            Else
                Return Math.Min(Math.Max(_Fadenkreuz_Phys_y.Value, Phys_y_min_ist), Phys_y_max_ist)
            End If

        End Get
    End Property

    Private ReadOnly Property Fadenkreuz_y() As Double
        Get
            If Not _Fadenkreuz_Phys_y.HasValue Then
                Return (yT + yB) / 2
            Else
                Return Math.Min(Math.Max(Phys_to_y(Fadenkreuz_Phys_y.Value), yB), yT)
            End If

        End Get
    End Property

    ''' <summary>
    ''' Draws both crosshair lines across the full plot, a circle at their intersection, and one
    ''' label per axis. Labels go to the side opposite the crosshair so they stay clear of it. In
    ''' the upper half, the x label sits on the bottom edge, and in the lower half on the top edge.
    ''' In the right half, the y label sits on the left edge, otherwise on the right edge.
    ''' </summary>
    Private Function ZeichneFadenkreuz() As Boolean
        Try

            Dim FadenkreuzBrush As New SolidColorBrush(FadenkreuzForeground)
            Dim x As Double = Fadenkreuz_x
            Dim y As Double = Fadenkreuz_y
            DiagrammCanvas.Children.Add(WPFKernel.clsDrawing.DrawLine(FadenkreuzBrush, FadenkreuzLiniendicke, xL, y, xR, y))
            DiagrammCanvas.Children.Add(WPFKernel.clsDrawing.DrawLine(FadenkreuzBrush, FadenkreuzLiniendicke, x, yT, x, yB))

            Dim x_oben, y_rechts As Double
            Dim ha_x, ha_y As HorizontalAlignment
            Dim va_x, va_y As VerticalAlignment

            ' Die Koordinaten der Beschriftungstorte

            Dim oben As Boolean = y < (yT + yB) / 2
            Dim rechts As Boolean = x >= (xR + xL) / 2

            If oben Then
                x_oben = yT
                va_x = VerticalAlignment.Bottom
                va_y = VerticalAlignment.Top
                If rechts Then
                    y_rechts = xL
                    ha_y = HorizontalAlignment.Left
                    ha_x = HorizontalAlignment.Right
                Else
                    y_rechts = xR
                    ha_y = HorizontalAlignment.Right
                    ha_x = HorizontalAlignment.Left
                End If
            Else
                x_oben = yB
                va_x = VerticalAlignment.Top
                va_y = VerticalAlignment.Bottom
                If rechts Then
                    y_rechts = xL
                    ha_y = HorizontalAlignment.Left
                    ha_x = HorizontalAlignment.Right
                Else
                    y_rechts = xR
                    ha_y = HorizontalAlignment.Right
                    ha_x = HorizontalAlignment.Left
                End If
            End If

            ' Schnittkreis 
            DiagrammCanvas.Children.Add(DrawCanvasKreis(New SolidColorBrush(Colors.Transparent), _
                                                        New SolidColorBrush(FadenkreuzForeground), _
                                                        FadenkreuzLiniendicke / 2, _
                                                        x, y, 6))

            ' The getter yields a value even when none is stored, so .Value is never read from
            ' Nothing here.
            DiagrammCanvas.Children.Add( _
                FadenkreuzBeschriftung_x(Fadenkreuz_Phys_x.Value, x, x_oben, FormatX, ha_x, va_x))

            DiagrammCanvas.Children.Add( _
                FadenkreuzBeschriftung_y(Fadenkreuz_Phys_y.Value, y_rechts, y, FormatY, ha_y, va_y))


            Return True

        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function

#Region "Fadenkreuz zeichnen durch Bediehnung"

    ''' <summary>
    ''' Converts a mouse y into a value clamped to the scaled range, so dragging past the frame pins
    ''' the crosshair at the edge.
    ''' </summary>
    Private Function y_to_Phys_MinMax(ByVal y As Double) As Double
        Dim physValue As Double
        Try
            physValue = y_to_Phys(y)

            If physValue > Phys_y_max_ist Then
                physValue = Phys_y_max_ist
            ElseIf physValue < Phys_y_min_ist Then
                physValue = Phys_y_min_ist
            End If

            Return physValue
        Catch ex As Exception
            _LastException = ex
            Return 0
        End Try
    End Function

    Private Function x_to_Phys_MinMax(ByVal x As Double) As Double
        Dim physValue As Double
        Try
            physValue = x_to_Phys(x)

            If physValue > Phys_x_max_ist Then
                physValue = Phys_x_max_ist
            ElseIf physValue < Phys_x_min_ist Then
                physValue = Phys_x_min_ist
            End If

            Return physValue
        Catch ex As Exception
            _LastException = ex
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' none means no drag is active; x moves the vertical line, y the horizontal one, and xy both.
    ''' </summary>
    Private Enum enmDragingMode
        none
        x
        y
        xy
    End Enum

    ''' <summary>
    ''' Starts a drag only inside the plot area. Within 6 px of the intersection both lines move;
    ''' within 6 px of one line, only that line moves. Example: 4 px right of and 10 px below the
    ''' intersection is 10.8 px away, so it grabs the vertical line in x mode. Capturing the mouse
    ''' keeps move and button-up events arriving while the pointer is outside the canvas.
    ''' </summary>
    Private Sub FadenkreuzMouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If Fadenkreuz Then

            Dim mx As Double = e.GetPosition(DiagrammCanvas).X

            Dim my As Double = e.GetPosition(DiagrammCanvas).Y


            ' Prüft, ob die Maus auf einer Ecke des Fadenkreuzes liegt
            If mx <= xR AndAlso mx >= xL AndAlso my <= yT AndAlso my >= yB Then
                ' Maus liegt im Achsenbereich

                Dim x As Double = mx - Fadenkreuz_x
                Dim y As Double = my - Fadenkreuz_y

                If Math.Sqrt(x ^ 2 + y ^ 2) <= FadenkreuzClickGenauigkeit Then
                    DragingMode = enmDragingMode.xy
                ElseIf Math.Abs(x) <= FadenkreuzClickGenauigkeit Then
                    DragingMode = enmDragingMode.x
                ElseIf Math.Abs(y) <= FadenkreuzClickGenauigkeit Then
                    DragingMode = enmDragingMode.y
                Else
                    DragingMode = enmDragingMode.none
                End If

            Else
                DragingMode = enmDragingMode.none
            End If

            If DragingMode <> enmDragingMode.none Then


                DiagrammCanvas.Cursor = Cursors.Hand
                DiagrammCanvas.CaptureMouse()
                e.Handled = True
            Else
                ' A click that grabs nothing releases any earlier capture.
                DiagrammCanvas.ReleaseMouseCapture()
            End If


        End If


    End Sub

    ''' <summary>
    ''' Ends any drag; the crosshair keeps its last position.
    ''' </summary>
    Private Sub FadenkreuzMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If Fadenkreuz Then
            DragingMode = enmDragingMode.none
            DiagrammCanvas.Cursor = Cursors.Arrow
            DiagrammCanvas.ReleaseMouseCapture()
        End If
    End Sub

    ''' <summary>
    ''' Without a drag, it only switches the cursor to a hand over either crosshair line. During a
    ''' drag, it converts the mouse position into clamped axis values and redraws just the crosshair
    ''' through _Zeichnen(True).
    ''' </summary>
    Private Sub FadenkreuzMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If Fadenkreuz Then
            Dim mx As Double = e.GetPosition(DiagrammCanvas).X
            Dim my As Double = e.GetPosition(DiagrammCanvas).Y

            If DragingMode = enmDragingMode.none Then
                ' Mausposition prüfen und den Mauscursor festlegen

                If mx <= xR AndAlso mx >= xL AndAlso my <= yT AndAlso my >= yB Then
                    Dim x As Double = mx - Fadenkreuz_x
                    Dim y As Double = my - Fadenkreuz_y

                    If Math.Abs(x) <= FadenkreuzClickGenauigkeit OrElse Math.Abs(y) <= FadenkreuzClickGenauigkeit Then
                        DiagrammCanvas.Cursor = Cursors.Hand
                    Else
                        DiagrammCanvas.Cursor = Cursors.Arrow
                    End If
                Else
                    DiagrammCanvas.Cursor = Cursors.Arrow

                End If


            Else
                ' Fadenkreuz darf neu gezeichnet werden

                Select Case DragingMode
                    Case enmDragingMode.x
                        Fadenkreuz_Phys_x = x_to_Phys_MinMax(mx)
                        ' The public setter flags the value as set from code, so the flag is
                        ' cleared again here; dragged positions then use the pixel-based digit
                        ' count in their label.
                        Fadenkreuz_Phys_x_manuell = False
                    Case enmDragingMode.y
                        Fadenkreuz_Phys_y = y_to_Phys_MinMax(my)
                        Fadenkreuz_Phys_y_manuell = False
                    Case Else
                        Fadenkreuz_Phys_x = x_to_Phys_MinMax(mx)
                        Fadenkreuz_Phys_x_manuell = False
                        Fadenkreuz_Phys_y = y_to_Phys_MinMax(my)
                        Fadenkreuz_Phys_y_manuell = False
                End Select

                DiagrammCanvas.Cursor = Cursors.Hand

                _Zeichnen(True)

            End If
        End If

    End Sub

#End Region

#Region "Achsenbeschriftung Fadenkreuz"

    ''' <summary>
    ''' Label for inner mode, placed at the tick on the y = 0 line. Values within NullwertGrenze_x
    ''' of zero get no label, so the crossing point of the two inner axes stays unlabelled.
    ''' </summary>
    Private Function InnenAchsenBeschriftung_x(ByVal Phys_x As Double, _
                            ByVal Brush_b As Brush, _
                            Optional ByVal Format As String = "{0}") As Border
        Dim y As Double

        Try

            If Math.Abs(Phys_x) >= NullwertGrenze_x Then

                Dim x As Double = Phys_to_x(Phys_x)
                y = Phys_to_y(0)

                Return InnenBeschriftung_x(Phys_x, Brush_b, x, y, Format, HorizontalAlignment.Center, VerticalAlignment.Top)
            Else

                Return Nothing

            End If
        Catch ex As Exception
            _LastException = ex
            Return Nothing
        End Try
    End Function

    Private Function InnenAchsenBeschriftung_y(ByVal Phys_y As Double, _
                            ByVal Brush_b As Brush, _
                            Optional ByVal Format As String = "{0}") As Border
        Dim x As Double

        Try

            If Math.Abs(Phys_y) >= NullwertGrenze_y Then

                Dim y As Double = Phys_to_y(Phys_y)
                x = Phys_to_x(0)

                Return InnenBeschriftung_y(Phys_y, Brush_b, _
                    x, y, Format, HorizontalAlignment.Right, VerticalAlignment.Center)
            Else

                Return Nothing

            End If
        Catch ex As Exception
            _LastException = ex
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds the text for the crosshair's x value. It uses FktAchsenwertUnten if set, otherwise
    ''' the unit formatter when EinheitX is set, otherwise a plain significant-digit format, and
    ''' then wraps the result with Format. The label is drawn in the crosshair colours.
    ''' </summary>
    Private Function FadenkreuzBeschriftung_x(ByVal Phys_x As Double, _
                                              ByVal x As Double, ByVal y As Double, _
                                              ByVal Format As String, _
                                              ByVal HorizontalAlignment As System.Windows.HorizontalAlignment, _
                                              ByVal VertikalAlignment As System.Windows.VerticalAlignment) As Border
        Try


            If String.IsNullOrEmpty(Format) Then Return Nothing


            Dim s_x As String
            ' Values set from code use 15 digits. IIf evaluates both branches, so the pixel-based
            ' count is computed in either case.
            Dim sign As Integer = CType(IIf(Fadenkreuz_Phys_x_manuell, 15, SignifikanteStellenPixelorientiertX(Phys_x)), Integer)


            If FktAchsenwertUnten Is Nothing Then
                If String.IsNullOrEmpty(EinheitX) Then
                    s_x = SyviNor.clsTools.FormatSignifikant(Phys_x, sign, NullwertGrenze_x)
                Else
                    s_x = FormatEinheit(Phys_x, EinheitX, NullwertGrenze_x, EinheitUnzulPraeffixX, sign)
                End If
            Else
                ' Die Funktion FktAchsenwertUnten wird verwendet um die Zahl anzuzeigen
                s_x = FktAchsenwertUnten(Phys_x)
            End If

            Dim Ausgabe As String = String.Format(Format, s_x)

            Return DrawCanvasTextBorder(Ausgabe, x, y, FontSize, FontFamily, _
                                   New SolidColorBrush(FadenkreuzForeground), New SolidColorBrush(FadenkreuzBackground), _
                                   New SolidColorBrush(FadenkreuzBorder), HorizontalAlignment, VertikalAlignment, 1)

        Catch ex As Exception
            _LastException = ex
            Return Nothing
        End Try
    End Function

    Private Function FadenkreuzBeschriftung_y(ByVal Phys_y As Double, _
                                            ByVal x As Double, ByVal y As Double, _
                                            ByVal Format As String, _
                                            ByVal HorizontalAlignment As System.Windows.HorizontalAlignment, _
                                            ByVal VertikalAlignment As System.Windows.VerticalAlignment) As Border
        Try
            If String.IsNullOrEmpty(Format) Then Return Nothing

            Dim s_y As String
            Dim sign As Integer = CType(IIf(Fadenkreuz_Phys_y_manuell, 15, SignifikanteStellenPixelorientiertY(Phys_y)), Integer)

            If FktAchsenwertLinks Is Nothing Then
                If String.IsNullOrEmpty(EinheitY) Then
                    s_y = SyviNor.clsTools.FormatSignifikant(Phys_y, sign, NullwertGrenze_y)
                Else
                    s_y = FormatEinheit(Phys_y, EinheitY, NullwertGrenze_y, EinheitUnzulPraeffixY, sign)
                End If
            Else
                ' Die Funktion FktAchsenwertLinks wird verwendet um die Zahl anzuzeigen
                s_y = FktAchsenwertLinks(Phys_y)
            End If


            Dim Ausgabe As String = String.Format(Format, s_y)

            Return DrawCanvasTextBorder(Ausgabe, x, y, FontSize, FontFamily, _
                                   New SolidColorBrush(FadenkreuzForeground), New SolidColorBrush(FadenkreuzBackground), _
                                   New SolidColorBrush(FadenkreuzBorder), HorizontalAlignment, VertikalAlignment, 1)

        Catch ex As Exception
            _LastException = ex
            Return Nothing
        End Try

    End Function

#End Region


#End Region

#Region "Normale Achsenbeschriftung"

    ''' <summary>
    ''' Shared number formatting for tick, marker and inner labels. SignifikanteStellen 0 selects
    ''' the digit count from SignifikanteStellenPixelorientiertX.
    ''' </summary>
    Private Function GetZahlX(ByVal Phys_x As Double, Optional ByVal SignifikanteStellen As Integer = 0) As String
        If SignifikanteStellen = 0 Then SignifikanteStellen = SignifikanteStellenPixelorientiertX(Phys_x)

        If FktAchsenwertUnten Is Nothing Then
            If String.IsNullOrEmpty(EinheitX) Then
                Return SyviNor.clsTools.FormatSignifikant(Phys_x, SignifikanteStellen, NullwertGrenze_x)
            Else
                Return FormatEinheit(Phys_x, EinheitX, NullwertGrenze_x, EinheitUnzulPraeffixX, SignifikanteStellen)
            End If
        Else
            Return FktAchsenwertUnten(Phys_x)
        End If
    End Function

    Private Function GetZahlY(ByVal Phys_y As Double, Optional ByVal SignifikanteStellen As Integer = 0) As String
        If SignifikanteStellen = 0 Then SignifikanteStellen = SignifikanteStellenPixelorientiertY(Phys_y)

        If FktAchsenwertLinks Is Nothing Then
            If String.IsNullOrEmpty(EinheitY) Then
                Return SyviNor.clsTools.FormatSignifikant(Phys_y, SignifikanteStellen, NullwertGrenze_y)
            Else
                Return FormatEinheit(Phys_y, EinheitY, NullwertGrenze_y, EinheitUnzulPraeffixY, SignifikanteStellen)
            End If
        Else
            Return FktAchsenwertLinks(Phys_y)
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing for an empty format or empty number text, and the callers then add no label.
    ''' </summary>
    Private Function Beschriftung_x(ByVal Phys_x As Double, _
                                    ByVal Brush_b As Brush, _
                                    ByVal x As Double, _
                                    ByVal y As Double, _
                                    ByVal Format As String, _
                                    ByVal HorizontalAlignment As HorizontalAlignment, _
                                    ByVal VertikalAlignment As VerticalAlignment, _
                                    Optional ByVal SignifikanteStellen As Integer = 0) As TextBlock
        Try

            If String.IsNullOrEmpty(Format) Then Return Nothing

            Dim Zahl As String = GetZahlX(Phys_x, SignifikanteStellen)


            If String.IsNullOrEmpty(Zahl) Then Return Nothing


            Dim Ausgabe As String = String.Format(Format, Zahl)


            Return DrawCanvasText(Ausgabe, x, y, Brush_b, FontSize, FontFamily, _
                                  HorizontalAlignment, VertikalAlignment)

        Catch ex As Exception
            _LastException = ex
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inner labels get a white box so they stay readable over the grid lines they sit on inside
    ''' the plot.
    ''' </summary>
    Private Function InnenBeschriftung_x(ByVal Phys_x As Double, _
                                         ByVal Brush_b As Brush, _
                                         ByVal x As Double, _
                                         ByVal y As Double, _
                                         ByVal Format As String, _
                                         ByVal HorizontalAlignment As HorizontalAlignment, _
                                         ByVal VertikalAlignment As VerticalAlignment, _
                                         Optional ByVal SignifikanteStellen As Integer = 0) As Border
        Try

            If String.IsNullOrEmpty(Format) Then Return Nothing

            Dim Zahl As String = GetZahlX(Phys_x, SignifikanteStellen)


            If String.IsNullOrEmpty(Zahl) Then Return Nothing


            Dim Ausgabe As String = String.Format(Format, Zahl)


            Return DrawCanvasTextBorder(Ausgabe, x, y, FontSize, FontFamily, _
                                  Brush_b, New SolidColorBrush(Colors.White), Nothing, HorizontalAlignment, VertikalAlignment)

        Catch ex As Exception
            _LastException = ex
            Return Nothing
        End Try
    End Function

    Private Function Beschriftung_y(ByVal Phys_y As Double, _
                                    ByVal Brush_b As Brush, _
                                    ByVal x As Double, _
                                    ByVal y As Double, _
                                    ByVal Format As String, _
                                    ByVal HorizontalAlignment As HorizontalAlignment, _
                                    ByVal VertikalAlignment As VerticalAlignment, _
                                    Optional ByVal SignifikanteStellen As Integer = 0) As TextBlock
        Try

            If String.IsNullOrEmpty(Format) Then Return Nothing

            Dim Zahl As String = GetZahlY(Phys_y, SignifikanteStellen)

            If String.IsNullOrEmpty(Zahl) Then Return Nothing


            Dim Ausgabe As String = String.Format(Format, Zahl)


            Return DrawCanvasText(Ausgabe, x, y, Brush_b, FontSize, FontFamily, _
                                  HorizontalAlignment, VertikalAlignment)

        Catch ex As Exception
            _LastException = ex
            Return Nothing
        End Try
    End Function

    Private Function InnenBeschriftung_y(ByVal Phys_y As Double, _
                                         ByVal Brush_b As Brush, _
                                         ByVal x As Double, _
                                         ByVal y As Double, _
                                         ByVal Format As String, _
                                         ByVal HorizontalAlignment As HorizontalAlignment, _
                                         ByVal VertikalAlignment As VerticalAlignment, _
                                         Optional ByVal SignifikanteStellen As Integer = 0) As Border
        Try

            If String.IsNullOrEmpty(Format) Then Return Nothing

            Dim Zahl As String = GetZahlY(Phys_y, SignifikanteStellen)

            If String.IsNullOrEmpty(Zahl) Then Return Nothing


            Dim Ausgabe As String = String.Format(Format, Zahl)


            Return DrawCanvasTextBorder(Ausgabe, x, y, FontSize, FontFamily, _
                                  Brush_b, New SolidColorBrush(Colors.White), Nothing, HorizontalAlignment, VertikalAlignment)

        Catch ex As Exception
            _LastException = ex
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Tries digit counts from 1 upward and stops at the first one for which the value returned by
    ''' SyviNor.clsTools.ZahlSignifikant maps to less than half a pixel from the exact value's
    ''' position. At 0.02 units per pixel, for example, half a pixel is 0.01 units. The loop stops
    ''' at 20, and an exception gives 3.
    ''' </summary>
    Private Function SignifikanteStellenPixelorientiertX(ByVal Phys_x As Double) As Integer
        Try
            Dim sign As Integer = 1
            Dim pos_x As Double = Phys_to_x(Phys_x)
            Dim pos_de_x As Double

            Do
                Dim de_x As Double = SyviNor.clsTools.ZahlSignifikant(Phys_x, sign)
                pos_de_x = Phys_to_x(de_x)
                If Math.Abs(pos_x - pos_de_x) < 0.5 Then Exit Do
                sign += 1
            Loop While sign < 20

            Return sign
        Catch ex As Exception
            Return 3 '' Standart
        End Try
    End Function

    Private Function SignifikanteStellenPixelorientiertY(ByVal Phys_y As Double) As Integer
        Try
            Dim sign As Integer = 1
            Dim pos_y As Double = Phys_to_y(Phys_y)
            Dim pos_de_y As Double

            Do
                Dim de_y As Double = SyviNor.clsTools.ZahlSignifikant(Phys_y, sign)
                pos_de_y = Phys_to_y(de_y)
                If Math.Abs(pos_y - pos_de_y) < 0.5 Then Exit Do
                sign += 1
            Loop While sign < 20

            Return sign
        Catch ex As Exception
            Return 3 '' Standart
        End Try
    End Function

#End Region

#Region "Error Logging"

    ''' <summary>
    ''' Creates or empties the log file (append False) and remembers its path.
    ''' </summary>
    Private Shared Sub InitTestLog(ByVal LogFileName As String)

        _LogFileName = LogFileName
        Using w As StreamWriter = New StreamWriter(_LogFileName, False)
            w.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Opens the file in append mode for each message, so InitTestLog must have set _LogFileName
    ''' first.
    ''' </summary>
    Private Shared Sub WriteTestLog(ByVal Message As String)
        Using w As StreamWriter = New StreamWriter(_LogFileName, True)
            w.WriteLine(Message)
            w.Close()
        End Using
    End Sub


#End Region

#End Region

End Class
