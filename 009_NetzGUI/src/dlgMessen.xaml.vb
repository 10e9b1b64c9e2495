' Shows the measured values of a clsObjekt.IStrom for the four indexed quantities 0 to 3, each in
' its own color from aCol. It has RMS labels with active and reactive power, an oscilloscope tab
' of sine curves and two phasor diagrams. Assigning Verteilung fills the labels and registers four
' curves, whose points the diagram pulls through GetKurve. On Loaded, samples are computed into
' aoWerte, and magnitudes and angles are copied into aoWerteU and aoWerteI, which the phasor
' getters hand out on redraw. Verteilung must therefore be set before the window loads.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Netzeditor
Imports InstromKernel

Partial Public Class dlgMessen
    Inherits System.Windows.Window

#Region "Variablen"
    Private _Verteilung As clsObjekt.IStrom
    Private _vetreil As Object
    ''' <summary>
    ''' One color per index 0 to 3. Curves, current phasors and voltage phasors all index this
    ''' array, so the same index gets the same color in every tab.
    ''' </summary>
    Private aCol(3) As Color
    Private Structure structWerteDKurven
        Dim x() As Double   'unabhängige
        Dim y() As Double   'abhängige
    End Structure
    ''' <summary>
    ''' Sampled curve points per index: x in milliseconds and y as instantaneous value.
    ''' BestimmKurvenwerte rebuilds these and GetKurve reads them.
    ''' </summary>
    Private aoWerte(3) As structWerteDKurven

    Private Structure structWerteDZeiger
        Dim dblPhi As Double    'Phasenwinkel rad
        Dim dblL As Double      'Länge (Betrag je nach U oder I)
    End Structure
    ''' <summary>
    ''' Phasor length and angle per index, filled by ZeichneZeiger and read back by GetZeigerI and
    ''' GetZeigerU.
    ''' </summary>
    Private aoWerteI(3) As structWerteDZeiger
    Private aoWerteU(3) As structWerteDZeiger


    ''' <summary>
    ''' Sampling step in seconds (0.5 ms). Over the 0 to 30.5 ms range this gives about 62 points
    ''' per curve.
    ''' </summary>
    Private Const cXStep As Double = 0.0005
#End Region

#Region "TypeDef"

#End Region

#Region "Initialisierung"
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitColors()
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Init()
        InitTexte()
    End Sub
    Private Sub InitColors()
        aCol(1) = Colors.Yellow
        aCol(2) = Colors.Lime
        aCol(3) = Colors.Magenta
        aCol(0) = Colors.Blue
    End Sub
    Public Property Verteilung() As clsObjekt.IStrom
        Set(value As clsObjekt.IStrom)
            _Verteilung = value
            ' Labels and curve registration depend on _Verteilung, so they are refreshed as soon
            ' as a value is assigned. A Nothing value would make Update fail on the first access.
            Update()
        End Set
        Get
            Return _Verteilung
        End Get
    End Property
    Private Sub Update()
        Dim i As Integer
        For i = 0 To 3
            With _Verteilung
                ' The "0.0" format rounds to one decimal, e.g. a Betrag of 229.96 shows as "230.0
                ' V".
                Me.GetLabelU(i).Text = Format(.U(i).Betrag, "0.0") & " V"
                Me.GetLabelI(i).Text = Format(.I(i).Betrag, "0.0") & " A"
            End With
        Next

        Me.lblP.Text = clsETNetz.GetPErgebnis(Me._Verteilung)
        Me.lblQ.Text = clsETNetz.GetQErgebnis(Me._Verteilung)

        With Me.DiagrammKurven
            ' Registers GetKurve once per index with that index's color and a width of 3. The
            ' diagram then requests points through the callback instead of receiving arrays.
            .AddKurve(AddressOf GetKurve, 0, New SolidColorBrush(aCol(0)), 3)
            .AddKurve(AddressOf GetKurve, 1, New SolidColorBrush(aCol(1)), 3)
            .AddKurve(AddressOf GetKurve, 2, New SolidColorBrush(aCol(2)), 3)
            .AddKurve(AddressOf GetKurve, 3, New SolidColorBrush(aCol(3)), 3)
        End With
    End Sub
    Private Sub AktualisiereKurvenbeschriftung()
        If Me.rbKurve_I.IsChecked Then
            Me.DiagrammKurven.TitelY = "I  [A]"
        End If
        ' Exactly one of the two radio buttons is expected to be checked. If neither is checked,
        ' the Y title keeps its previous text.
        If Me.rbKurve_U.IsChecked Then
            Me.DiagrammKurven.TitelY = "U  [V]"
        End If
    End Sub
    Private Sub Init()
        Me.rbKurve_U.IsChecked = True
        With Me.DiagrammKurven
            .TitelX = "t [ms]"
            .AutoSkalierungY = WPFControls.Diagramm.enmAutoScale.Symetrisch
            .AutoSkalierungX = WPFControls.Diagramm.enmAutoScale.Beide
        End With
    End Sub
    ''' <summary>
    ''' Maps index 0 to 3 onto the voltage text blocks. Any other index leaves rtn unset and returns
    ''' Nothing.
    ''' </summary>
    Private function GetLabelU(ByVal idx As Int16) As TextBlock
        Dim rtn As TextBlock
        Select Case idx
            Case 0 : rtn = Me.lblUL0
            Case 1 : rtn = Me.lblUL1
            Case 2 : rtn = Me.lblUL2
            Case 3 : rtn = Me.lblUL3
        End Select
        Return rtn
    End function
    Private function GetLabelI(ByVal idx As Int16) As TextBlock
        Dim rtn As TextBlock
        Select Case idx
            Case 0 : rtn = Me.lblIL0
            Case 1 : rtn = Me.lblIL1
            Case 2 : rtn = Me.lblIL2
            Case 3 : rtn = Me.lblIL3
        End Select
        Return rtn
    End function
#End Region

#Region "Texte"
    Private Sub InitTexte()
        Me.ButtonCancel.Content = Anwendung.Translate("Ok")
        Me.Title = Anwendung.Translate("Messen")

        Me.TabItemKurven.Header = Anwendung.Translate("Oszilloskop")
        Me.TabItemZeiger.Header = Anwendung.Translate("Zeigerdiagramm")
        Me.TabItemWerte.Header = Anwendung.Translate("Effektivwerte")

        Me.lblSpannung.Text = Anwendung.Translate("Spannung")
        ' The second tab reuses the already translated caption instead of translating it again.
        Me.lblSpannung2.Text = Me.lblSpannung.Text
        Me.lblStrom.Text = Anwendung.Translate("Strom")
        Me.lblStrom2.Text = Me.lblStrom.Text
        Me.lblWirkleistung.Text = Anwendung.Translate("Wirkleistung")
        Me.lblBlindLeistung.Text = Anwendung.Translate("Blindleistung")
    End Sub


#End Region

#Region "Buttons"
    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        ' Setting DialogResult in WPF requires the window to have been shown with ShowDialog.
        Me.DialogResult = False
        Me.Close()
    End Sub
#End Region

    ''' <summary>
    ''' Collapsed hides the element and also frees its layout space, unlike Hidden.
    ''' </summary>
    Private Function GetVisibility(ByVal blnVisible As Boolean) As Visibility
        If blnVisible Then Return Visibility.Visible
        Return Visibility.Collapsed
    End Function

#Region "Kurve"
    ''' <summary>
    ''' The y values depend on which radio button is checked, so the samples are recomputed after
    ''' the caption changes.
    ''' </summary>
    Private Sub RadioButtonKurveY_Click(sender As Object, e As RoutedEventArgs)
        AktualisiereKurvenbeschriftung()
        BestimmKurvenwerte()
    End Sub
#End Region

#Region "Zeiger"
    Private Sub ZeigerI_Initialized(sender As Object, e As EventArgs)
        Dim dgr As WPFControls.ZeigerDiagramm = sender
        ' Current phasors are drawn dashed, while the voltage phasors below use the same colors
        ' but solid lines. That keeps the two quantities of one index apart.
        dgr.AddZeiger(AddressOf GetZeigerI0, GetPen(aCol(0), 2, PenLineCap.Square, System.Windows.Media.DashStyles.Dash))
        dgr.AddZeiger(AddressOf GetZeigerI1, GetPen(aCol(1), 2, PenLineCap.Square, System.Windows.Media.DashStyles.Dash))
        dgr.AddZeiger(AddressOf GetZeigerI2, GetPen(aCol(2), 2, PenLineCap.Square, System.Windows.Media.DashStyles.Dash))
        dgr.AddZeiger(AddressOf GetZeigerI3, GetPen(aCol(3), 2, PenLineCap.Square, System.Windows.Media.DashStyles.Dash))
    End Sub
    Private Sub ZeigerU_Initialized(sender As Object, e As EventArgs)
        Dim dgr As WPFControls.ZeigerDiagramm = sender
        dgr.AddZeiger(AddressOf GetZeigeru0, GetPen(aCol(0), 2, PenLineCap.Square, System.Windows.Media.DashStyles.Solid))
        dgr.AddZeiger(AddressOf GetZeigeru1, GetPen(aCol(1), 2, PenLineCap.Square, System.Windows.Media.DashStyles.Solid))
        dgr.AddZeiger(AddressOf GetZeigeru2, GetPen(aCol(2), 2, PenLineCap.Square, System.Windows.Media.DashStyles.Solid))
        dgr.AddZeiger(AddressOf GetZeigeru3, GetPen(aCol(3), 2, PenLineCap.Square, System.Windows.Media.DashStyles.Solid))
    End Sub
    ''' <summary>
    ''' Builds a pen with a solid color brush of width intW and the given end cap and dash pattern.
    ''' </summary>
    Private Function GetPen(ByVal col As Color, ByVal intW As Integer, ByVal endCap As PenLineCap, ByVal dashSt As DashStyle) As Pen
        Return New Pen(New SolidColorBrush(col), intW) With {.EndLineCap = endCap, .DashStyle = dashSt}
    End Function
    ''' <summary>
    ''' Each of these fixed-index wrappers lets one phasor registered with AddZeiger fetch its own
    ''' index through the shared lookup.
    ''' </summary>
    Public Function GetZeigeru0(ByRef dblL As Double, ByRef dblPhi As Double) As Boolean
        Return GetZeigerU(dblL, dblPhi, 0)
    End Function
    Public Function GetZeigeru1(ByRef dblL As Double, ByRef dblPhi As Double) As Boolean
        Return GetZeigerU(dblL, dblPhi, 1)
    End Function
    Public Function GetZeigeru2(ByRef dblL As Double, ByRef dblPhi As Double) As Boolean
        Return GetZeigerU(dblL, dblPhi, 2)
    End Function
    Public Function GetZeigeru3(ByRef dblL As Double, ByRef dblPhi As Double) As Boolean
        Return GetZeigerU(dblL, dblPhi, 3)
    End Function
    Public Function GetZeigerI0(ByRef dblL As Double, ByRef dblPhi As Double) As Boolean
        Return GetZeigerI(dblL, dblPhi, 0)
    End Function
    Public Function GetZeigerI1(ByRef dblL As Double, ByRef dblPhi As Double) As Boolean
        Return GetZeigerI(dblL, dblPhi, 1)
    End Function
    Public Function GetZeigerI2(ByRef dblL As Double, ByRef dblPhi As Double) As Boolean
        Return GetZeigerI(dblL, dblPhi, 2)
    End Function
    Public Function GetZeigerI3(ByRef dblL As Double, ByRef dblPhi As Double) As Boolean
        Return GetZeigerI(dblL, dblPhi, 3)
    End Function
    ''' <summary>
    ''' Passes the current phasor of index intPhase back through the ByRef arguments. An index
    ''' outside 0 to 3 raises an exception, which is caught and reported as False.
    ''' </summary>
    Private Function GetZeigerI(ByRef dblL As Double, ByRef dblPhi As Double, ByVal intPhase As Integer) As Boolean
        Try
            If aoWerte Is Nothing Then Return False
            dblPhi = aoWerteI(intPhase).dblPhi
            dblL = aoWerteI(intPhase).dblL

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Function GetZeigerU(ByRef dblL As Double, ByRef dblPhi As Double, ByVal intPhase As Integer) As Boolean
        Try
            If aoWerte Is Nothing Then Return False
            dblPhi = aoWerteU(intPhase).dblPhi
            dblL = aoWerteU(intPhase).dblL

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Copies magnitude and angle of every index into the phasor arrays, then invalidates both
    ''' diagrams so they redraw and query the getters again. Errors are reported through AppError
    ''' and yield False.
    ''' </summary>
    Private Function ZeichneZeiger() As Boolean
        Try
            Dim i As Int32
            For i = 0 To 3
                Me.aoWerteU(i).dblL = Me._Verteilung.U(i).Betrag
                Me.aoWerteU(i).dblPhi = Me._Verteilung.U(i).Winkel

                Me.aoWerteI(i).dblL = Me._Verteilung.I(i).Betrag
                Me.aoWerteI(i).dblPhi = Me._Verteilung.I(i).Winkel
            Next
            Me.dgrZeigerI.UpdateLayout()
            Me.dgrZeigerI.InvalidateVisual()

            Me.dgrZeigerU.UpdateLayout()
            Me.dgrZeigerU.InvalidateVisual()

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try

    End Function
#End Region

#Region "Kurve"
    ''' <summary>
    ''' Called by the diagram for each sample Index of the curve whose phase row is selected by Tag.
    ''' It returns False when no samples exist or Index is past the last one. It also returns False
    ''' for an array holding only one element, because intMaxIndex must exceed 0.
    ''' </summary>
    Private Function GetKurve(ByVal Tag As Object, ByVal Index As Integer, ByRef Phys_x As Double, _
                              ByRef Phys_y As Double, ByRef Verbinden As Boolean) As Boolean
        'Hier soll die y-Koordinate (Dim y as double) berechnet werden in Abhängigkeit der x-Koordinate (Dim x as Double)
        'Setzen Sie auch Verbinden auf True oder False, je nachdem ob die Kurve verbunden wird oder nicht (diskrete Meßpunkte)

        Try
            Dim Idx As Integer
            Idx = Tag
            If aoWerte(Idx).x Is Nothing Then Return False
            Dim intMaxIndex As Integer
            intMaxIndex = UBound(aoWerte(Idx).x)

            If intMaxIndex > 0 And Index <= intMaxIndex Then
                Phys_x = Me.aoWerte(Idx).x(Index)
                Phys_y = Me.aoWerte(Idx).y(Index)
                ' All points are connected into a continuous line, since the samples represent a
                ' sine and not discrete measurements.
                Verbinden = True
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Function BestimmKurvenwerte() As Boolean
        'mögliche Bezüge für x und y: t, U_Netzspannung, P_Zuleitung, P_Verbrauch
        Dim i As Integer
        Dim dblPhi As Double
        Dim x As Double, y As Double

        Try
            Dim blnKurvenKonstant As Boolean = True
            ' For each index, samples t from 0 to 30.5 ms, which is about one and a half periods
            ' of 50 Hz (20 ms each).
            For intPhase As Integer = 0 To 3
                'zunächst t:=x
                i = 0
                x = 0
                Do While (x <= 0.0305)
                    ' At i = 0 this ReDim shrinks both arrays to a single element, which discards
                    ' samples from an earlier run. After that, each pass grows the arrays by one.
                    ReDim Preserve aoWerte(intPhase).x(i), aoWerte(intPhase).y(i)
                    aoWerte(intPhase).x(i) = x * 1000
                    If Me.rbKurve_I.IsChecked Then
                        dblPhi = Me._Verteilung.I(intPhase).Winkel
                        ' Winkel is used as radians inside Sin. At x = 0.005 the term 2π·50·x is
                        ' π/2, so with angle 0 the sine is 1.
                        y = Me._Verteilung.I(intPhase).Betrag * Math.Sin(2 * Math.PI * 50 * x + dblPhi)
                    End If

                    If Me.rbKurve_U.IsChecked Then
                        dblPhi = Me._Verteilung.U(intPhase).Winkel
                        y = Me._Verteilung.U(intPhase).Betrag * Math.Sin(2 * Math.PI * 50 * x + dblPhi)
                    End If
                    ' Multiplying by √2 turns the RMS magnitude into the peak value, e.g. Betrag
                    ' 230 gives a peak of about 325.3.
                    aoWerte(intPhase).y(i) = y * Math.Sqrt(2)
                    x = x + cXStep
                    i = i + 1

                    ' blnKurvenKonstant stays True only if every sample of every phase is equal, for
                    ' example when all magnitudes are zero. The Y axis is then fixed to ±100 so it
                    ' still has a span.
                    If aoWerte(intPhase).y.Max <> aoWerte(intPhase).y.Min Then blnKurvenKonstant = False

                Loop
            Next
            If blnKurvenKonstant Then
                Me.DiagrammKurven.AutoSkalierungY = WPFControls.Diagramm.enmAutoScale.Keine
                Me.DiagrammKurven.Phys_y_min = -100
                Me.DiagrammKurven.Phys_y_max = +100
            Else
                Me.DiagrammKurven.AutoSkalierungY = WPFControls.Diagramm.enmAutoScale.Symetrisch
            End If

            ' Redraw is triggered explicitly, because the diagram pulls the new points through
            ' GetKurve only when it draws.
            Me.DiagrammKurven.Zeichnen()
            Me.DiagrammKurven.UpdateLayout()
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try

    End Function
#End Region

#Region "Loaded"
    Private Sub dlgMessen_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Curve samples are computed first. The caption then follows the checked radio button, and
        ' the phasor values are filled last, just before the phasor diagrams are invalidated.
        BestimmKurvenwerte()
        AktualisiereKurvenbeschriftung()
        ZeichneZeiger()
    End Sub
#End Region
End Class
