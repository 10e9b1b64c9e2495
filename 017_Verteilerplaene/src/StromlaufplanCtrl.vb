' Implements a WPF control that draws a circuit diagram (Stromlaufplan) and handles mouse
' interaction with it. The Drawing area pulls its visuals through VisualProvider, which collects
' the elements' own visuals, a PE bar with its feed and outgoing lines, and a selection highlight.
' Setting SLP, Selection or SichtbareZellen calls Refresh, which resizes the area, sets up the
' clip for the visible cell range and redraws. Mouse handlers on the scroller update the hover
' info grid, set the selection, open the context menu or start editing. The horizontal axis ruler
' is rebuilt whenever scrolling, zoom or axis visibility changes, because it bakes in the current
' scroll offset.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Interop
Imports WPFControls.Extensions
Imports Netzeditor
Imports Netzeditor.clsDef
Imports System.ComponentModel

Public Class StromlaufplanCtrl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Passed to Drawing as its starting zoom; SetPrintMode divides a custom zoom by
    ''' Drawing.InitialZoom, which is set from this value.
    ''' </summary>
    Private Const INITIAL_ZOOM As Double = 0.9

    ''' <summary>
    ''' WithEvents makes assigning a new plan move the PropertyChanged handler from the old plan to
    ''' the new one.
    ''' </summary>
    Private WithEvents _SLP As Stromlaufplan
    Public Property SLP As Stromlaufplan
        Get
            Return _SLP
        End Get
        Set(ByVal value As Stromlaufplan)
            ' The value must not be Nothing, because its axis flag is read at once; Refresh then
            ' redraws the new plan.
            _SLP = value
            Drawing.IsAchsenVisible = _SLP.IsAchsenVisible
            Me.Refresh()
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private _Fenster As StromlaufplanFenster
    Public Property Fenster() As StromlaufplanFenster
        Get
            Return _Fenster
        End Get
        Set(ByVal value As StromlaufplanFenster)
            _Fenster = value
        End Set
    End Property

    Private _leftMouseButtonPressed As Boolean = False

    Private _Selection As SLPAbstractSelection = Nothing
    Public Property Selection As SLPAbstractSelection
        Get
            Return _Selection
        End Get
        Set(ByVal value As SLPAbstractSelection)
            ' Only a different object reference counts as a change, so assigning the same
            ' selection again neither redraws nor raises PropertyChanged.
            If Not ReferenceEquals(value, _Selection) Then
                _Selection = value
                Me.Refresh()
                NotifyPropertyChanged("Selection")
            End If
        End Set
    End Property

    ''' <summary>
    ''' With no plan loaded this reports True. Refresh raises PropertyChanged for it so that
    ''' bindings read it again after each redraw.
    ''' </summary>
    Public ReadOnly Property IsZusammenhaengend As Boolean
        Get
            If SLP Is Nothing Then
                Return True
            Else
                Return SLP.IsZusammenhaengend
            End If
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ' Drawing gets its visuals by calling back into VisualProvider, so everything it shows is
        ' built there.
        Drawing.VisualProvider = New DrawArea.D_VisualProvider(AddressOf VisualProvider)
        Drawing.InitialZoom = INITIAL_ZOOM
    End Sub

    ''' <summary>
    ''' The order matters: the area size is set first, and setupClip reads GetDrawArea and the zoom,
    ''' before Drawing redraws.
    ''' </summary>
    Public Sub Refresh()
        Drawing.AreaSize = GetDrawArea()
        setupClip()
        Drawing.Refresh()
        Me.NotifyPropertyChanged("IsZusammenhaengend")
    End Sub

    Private Sub refreshAchsen()
        ' The ruler is removed first so that an old one never stays behind when the axes are
        ' hidden.
        CanvasAchseH.Clear()
        If Drawing.IsAchsenVisible Then
            CanvasAchseH.AddVisual(createAchseH)
        End If
    End Sub

    ''' <summary>
    ''' Schneidet alles ab was außerhalb der sichtbaren Zellen liegt
    ''' </summary>
    Private Sub setupClip()
        ' Without a visible cell range, the whole plan is shown with no clipping.
        If SichtbareZellen Is Nothing Then
            Drawing.Clip = Nothing
            Drawing.LayoutTransform = Nothing
        Else
            Dim offsetX As Double = 0, offsetY As Double = 0
            ' Cell indices start at 1, so only a range beginning after column 1 is shifted. For
            ' example, XMin = 3 moves the content left by two scaled cell widths.
            If SichtbareZellen.XMin > 1 Then
                offsetX = -((SichtbareZellen.XMin - 1) * Netzeditor.clsDef.SLP_CELL_WIDTH * Drawing.ZoomFactorReal)
            End If
            If SichtbareZellen.YMin > 1 Then
                offsetY = -((SichtbareZellen.YMin - 1) * Netzeditor.clsDef.SLP_CELL_HEIGHT * Drawing.ZoomFactorReal)
            End If

            ' The translation moves the first visible cell to the origin. The clip below starts at
            ' the positive offset, so in the translated view it begins at that same origin and
            ' cuts off every cell before XMin.
            Me.BorderPadding.RenderTransform = New TranslateTransform(offsetX, offsetY)

            Dim sizeDrawing = GetDrawArea()
            ' The clip size is the visible cell area plus the drawing's top-left offset, both
            ' scaled by the real zoom, so cells after XMax and YMax are cut off as well.
            Dim myClip As New Rect(-offsetX, -offsetY,
                                   (sizeDrawing.Width + Drawing.TopLeftOffset.X) * Drawing.ZoomFactorReal,
                                   (sizeDrawing.Height + Drawing.TopLeftOffset.Y) * Drawing.ZoomFactorReal)
            Me.BorderPadding.Clip = New RectangleGeometry(myClip)
        End If
    End Sub

    ''' <summary>
    ''' Rückgabe aller Drawingvisuals die für den Stromlaufplan erzeugt werden sollen
    ''' </summary>
    Public Function VisualProvider() As IList(Of DrawingVisual)
        ' An empty list is returned when no plan is set, so Drawing shows nothing.
        Dim list As New List(Of DrawingVisual)

        If SLP Is Nothing Then
            Return list
        End If

        ' Passes the column range to each element's visual: the whole raster, or only the visible
        ' columns.
        Dim SLPInfo As New clsObjekt.SLPUpdateInfo()
        If Me.SichtbareZellen Is Nothing Then
            SLPInfo.KXStart = SLP.RasterSize.XMin
            SLPInfo.KXEnd = SLP.RasterSize.XMax
        Else
            SLPInfo.KXStart = Me.SichtbareZellen.XMin
            SLPInfo.KXEnd = Me.SichtbareZellen.XMax
        End If

        'alle Objekte abzeichnen
        For Each objekt As clsObjekt In SLP.Elemente
            ' Distributions are always drawn. Every other element is drawn only if its cell passes
            ' isCellVisible and it has a visual.
            If TypeOf (objekt) Is clsVerteilung OrElse isCellVisible(objekt.SLPKoordinateX, objekt.SLPKoordinateY) Then
                If objekt.SLPHasVisual Then
                    list.Add(objekt.SLPVisual(SLPInfo))
                End If
            End If
        Next

        'PEN-Schiene
        list.Add(createPESchiene())

        'füge Selection als Rechteck oder etwas anderes hinzu
        If Not Me.Selection Is Nothing Then
            ' The selection highlight is added after all other visuals.
            list.Add(CreateSelectionVisual)
        End If
        Return list
    End Function

    ''' <summary>
    ''' Ermittelt die Selection (betroffenes Element im Stromlaufplan) anhand der Mausposition
    ''' </summary>
    Private Function GetSelectionForPoint(pt As Point) As SLPAbstractSelection
        ' The point is given in Drawing coordinates, and the plan resolves it to a selection,
        ' which may be Nothing.
        If SLP Is Nothing Then
            Return Nothing
        End If

        Return SLP.FindByPosition(pt.X, pt.Y)
    End Function

    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    Public Sub ScrollToSelection()
        If Not Me.Selection Is Nothing Then
            ' The rectangle covers the selected cell and is then grown by 40 px on the left and
            ' right and 20 px on the top and bottom, so BringIntoView leaves some margin around
            ' the cell.
            Dim sRect As New Rect(clsObjekt.X2PxSLP(Me.Selection.KoordinateX),
                                  clsObjekt.Y2PxSLP(Me.Selection.KoordinateY),
                                  Netzeditor.clsDef.SLP_CELL_WIDTH, Netzeditor.clsDef.SLP_CELL_HEIGHT)
            sRect.Inflate(40.0, 20.0)
            Drawing.BringIntoView(sRect)
        End If
    End Sub


    ''' <summary>
    ''' Rows of the hover info box, rebuilt by updateObjektInfo; being an ObservableCollection, a
    ''' bound grid sees each Clear and Add.
    ''' </summary>
    Private _CurObjectInfo As New System.Collections.ObjectModel.ObservableCollection(Of clsDef.clsGridViewInfoItem)
    Public ReadOnly Property CurObjectInfo() As System.Collections.ObjectModel.ObservableCollection(Of clsDef.clsGridViewInfoItem)
        Get
            Return _CurObjectInfo
        End Get
    End Property

    ''' <summary>
    ''' The object shown in the info box at the last mouse move, kept so that the rows are rebuilt
    ''' only when the pointer moves to a different object.
    ''' </summary>
    Private _objMouseOverLast As clsObjekt = Nothing
    ''' <summary>
    ''' ermittelt das aktuell selektierte Objekt und gibt die daten der kleinen infobox zurück
    ''' </summary>
    ''' <param name="ptMouse"></param>
    Private Sub updateObjektInfo(ptMouse As Point)
        'get info for the selected element
        Dim InfoZeile As clsDef.stcInfoZeile() = {New clsDef.stcInfoZeile}
        ' Only a change of object causes a rebuild, so moving between the input and outputs of the
        ' same object keeps the rows already shown.
        Dim sel_element = GetSelectionForPoint(ptMouse)

        Dim result As Boolean = False
        ' When the pointer leaves all objects, the rows are cleared only once, on the first move
        ' after an object was shown.
        If sel_element Is Nothing OrElse sel_element.Objekt Is Nothing Then
            If _objMouseOverLast IsNot Nothing Then
                'bei geändertem Selection den Text aktualisieren
                _CurObjectInfo.Clear()
                result = False
            End If
        Else
            Dim obj As clsObjekt = sel_element.Objekt
            If obj IsNot _objMouseOverLast Then
                'bei geändertem Selection den Text aktualisieren

                If TypeOf sel_element Is SLPSimpleSelection Then
                    obj.GetInfo(0, InfoZeile)
                ElseIf TypeOf sel_element Is SLPEingangSelection Then
                    obj.GetInfo(0, InfoZeile)
                ElseIf TypeOf sel_element Is SLPAusgangSelection Then
                    ' Outputs are 0-based in the selection, but GetInfo takes 0 for the object
                    ' itself, so output n is asked for as node n + 1. For example, Ausgang 2 gives
                    ' node 3.
                    Dim knot As Short = CType(sel_element, SLPAusgangSelection).Ausgang + 1
                    obj.GetInfo(knot, InfoZeile)
                End If

                _CurObjectInfo.Clear()
                For Each item In InfoZeile
                    _CurObjectInfo.Add(New clsDef.clsGridViewInfoItem(item.Name, item.Wert, item.Farbe))
                Next
                result = True
            End If
        End If

        'mindestens 15 Einträge anhängen
        'workaround um den Refresh zu forcieren
        If result Then
            ' Pads the rows with blank entries until there are 16. For example, with 4 rows, i
            ' runs from 4 to 15 and adds 12 blanks; with 16 or more rows, nothing is added.
            For i = _CurObjectInfo.Count To 15
                _CurObjectInfo.Add(New clsDef.clsGridViewInfoItem(" ", ""))
            Next
        End If

        ' A selection without an object stores Nothing here too, so the next object under the
        ' pointer is always shown.
        If sel_element Is Nothing Then
            _objMouseOverLast = Nothing
        Else
            _objMouseOverLast = sel_element.Objekt
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no cable or its length is not positive. Otherwise it
    ''' builds name, cross-section and "mm²", and adds the count when it is above 1. For example, a
    ''' cable with cross-section 16 and count 2 gives "&lt;name&gt; 16 mm² (2 x)".
    ''' </summary>
    Public Shared Function GetLeitungBezeichnung(leitung As clsLeitung)
        Dim result As String = ""
        If Not leitung Is Nothing Then
            If leitung.Param_Laenge > 0 Then
                result = leitung.Bezeichnung + " " + leitung.Querschnitt.ToString() + " mm²"
                If leitung.Param_Anzahl > 1 Then
                    result += " (" & leitung.Param_Anzahl & " x)"
                End If
            End If
        End If
        Return result
    End Function

    Public Shared Function GetKnotenBezeichnung(zweig As clsZweig, isEingang As Boolean)
        Dim result As String = ""
        If Not zweig Is Nothing Then
            ' On the input side, the name of the object connected to the branch's input is used.
            ' On the output side, the name of the object on output 1 is used.
            If isEingang Then
                Dim obj As clsObjekt = Nothing
                If zweig.Get_ConnectionIN(obj) Then
                    result = obj.Param_Name
                End If

            Else
                Dim obj As clsObjekt = Nothing
                If zweig.Get_ConnectionOUT(obj, 1) Then
                    result = obj.Param_Name

                    ' An unnamed distribution with exactly one output takes the name of that
                    ' output's consumer; any other case keeps the empty name.
                    If String.IsNullOrWhiteSpace(result) AndAlso TypeOf obj Is clsVerteilung Then
                        'falls die Verteilung keinen Namen hat prüfen ob es dort nur ein Abgang gibt und diesen Namen verwenden
                        Dim verteilung = DirectCast(obj, clsVerteilung)
                        If verteilung.Anzahl_Out = 1 Then
                            Dim verteiler = verteilung.Out_Objekte(0)
                            If verteiler.Objekt IsNot Nothing AndAlso TypeOf verteiler.Objekt Is clsVerbraucher Then
                                result = DirectCast(verteiler.Objekt, clsVerbraucher).Param_Name
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return result
    End Function

    Public Sub SetPrintMode(enable As Boolean, customZoom As Double)
        If enable Then
            AreaScroller.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
            AreaScroller.VerticalScrollBarVisibility = ScrollBarVisibility.Hidden
            ' Hides the scroll bars and scales by the initial zoom. For example, customZoom 0.45
            ' with InitialZoom 0.9 sets ZoomFactor to 0.5.
            Drawing.ZoomFactor = customZoom / Drawing.InitialZoom
        Else
            AreaScroller.HorizontalScrollBarVisibility = ScrollBarVisibility.Visible
            AreaScroller.VerticalScrollBarVisibility = ScrollBarVisibility.Visible
            ' Leaving print mode restores the plan's own zoom, so SLP must be set at that point.
            Drawing.ZoomFactor = Me.SLP.ZoomFactor
        End If
    End Sub

    Private _SichtbareZellen As IntSize = Nothing
    Public Property SichtbareZellen() As IntSize
        Get
            Return _SichtbareZellen
        End Get
        Set(ByVal value As IntSize)
            ' Like Selection, only a new reference triggers Refresh, which recomputes the area
            ' size and the clip.
            If Not ReferenceEquals(value, _SichtbareZellen) Then
                _SichtbareZellen = value
                Me.Refresh()
                NotifyPropertyChanged("SichtbareZellen")
            End If
        End Set
    End Property


    Public Function isVisibleX(x As Integer) As Boolean
        If SichtbareZellen Is Nothing Then
            ' With no range set, any positive index counts as visible, so 0 and negative cells are
            ' hidden.
            Return x > 0
        Else
            With SichtbareZellen
                Return x >= .XMin AndAlso x <= .XMax
            End With
        End If
    End Function

    Public Function isVisibleY(y As Integer) As Boolean
        If SichtbareZellen Is Nothing Then
            Return y > 0
        Else
            With SichtbareZellen
                Return y >= .YMin AndAlso y <= .YMax
            End With
        End If
    End Function

    ''' <summary>
    ''' A cell is visible only if both its column and its row are within range.
    ''' </summary>
    Public Function isCellVisible(x As Integer, y As Integer) As Boolean
        Return isVisibleX(x) AndAlso isVisibleY(y)
    End Function

    ''' <summary>
    ''' gibt entweder SLP.PixelSize oder die Abmessung der sichtbaren (bereits gezeichneten) daten zurück
    ''' </summary>
    Public Function GetDrawArea() As Size
        ' With no visible range, the plan's full pixel size is returned, which requires SLP to be
        ' set.
        If SichtbareZellen Is Nothing Then
            Return SLP.PixelSize
        Else
            With SichtbareZellen
                ' The range is inclusive. For example, XMin 3 and XMax 7 give 5 cell widths.
                Return New Size(Netzeditor.clsDef.SLP_CELL_WIDTH * (.XMax - .XMin + 1), Netzeditor.clsDef.SLP_CELL_HEIGHT * (.YMax - .YMin + 1))
            End With
        End If
    End Function

    Public ReadOnly Property ViewportSize As Size
        Get
            ' The scroller's actual size minus the horizontal and vertical margins of the padding
            ' border.
            Return New Size(Me.AreaScroller.ActualWidth - Me.BorderPadding.Margin.Left - Me.BorderPadding.Margin.Right,
                            Me.AreaScroller.ActualHeight - Me.BorderPadding.Margin.Top - Me.BorderPadding.Margin.Bottom)
        End Get
    End Property

    Public Sub GetMaxCells(availabileSize As Size, ByRef outNumX As Integer, ByRef outNumY As Integer)
        ' Space taken by the right margin, the vertical axis canvas and the scaled top-left offset
        ' of the drawing; the vertical case uses the bottom margin and the horizontal axis height.
        Dim xClip As Double = Me.BorderPadding.Margin.Right + Me.CanvasAchseV.Width + Drawing.TopLeftOffset.X * Drawing.ZoomFactorReal
        Dim yClip As Double = Me.BorderPadding.Margin.Bottom + Me.CanvasAchseH.Height + Drawing.TopLeftOffset.Y * Drawing.ZoomFactorReal

        ' Whole cells only. For example, a width of 1000 with 100 taken up and a scaled cell 100
        ' px wide gives 9 columns.
        outNumX = Math.Floor((availabileSize.Width - xClip) / (Netzeditor.clsDef.SLP_CELL_WIDTH * Drawing.ZoomFactorReal))
        outNumY = Math.Floor((availabileSize.Height - yClip) / (Netzeditor.clsDef.SLP_CELL_HEIGHT * Drawing.ZoomFactorReal))
    End Sub

    Private Function CreateSelectionVisual() As DrawingVisual
        If Selection Is Nothing Then
            Return Nothing
        End If

        Dim objekt = Selection.Objekt
        ' The highlight is one cell in size, shifted left by a fixed amount from the cell's pixel
        ' position.
        Dim r As New Rect(clsObjekt.X2PxSLP(Selection.KoordinateX) - 31.25,
                          clsObjekt.Y2PxSLP(Selection.KoordinateY), Netzeditor.clsDef.SLP_CELL_WIDTH, Netzeditor.clsDef.SLP_CELL_HEIGHT)

        Dim sel As New System.Windows.Media.DrawingVisual
        Dim drawc As DrawingContext = sel.RenderOpen()
        ' A 30 % transparent yellow fill with a 2 px dark-orange border, so the element underneath
        ' stays visible.
        Dim solidBrush As New SolidColorBrush(Media.Colors.Yellow)
        solidBrush.Opacity = 0.3
        drawc.DrawRectangle(solidBrush, New Pen(Media.Brushes.DarkOrange, 2), r)
        drawc.Close()
        Return sel
    End Function

    Private Function createPESchiene() As DrawingVisual
        ' The PE bar runs from the first raster column to 150 px past the last one, 30 px above
        ' the last row. The "PE" label is right-aligned in a 50 px box that ends just left of the
        ' bar.
        Dim x2 As Double = clsObjekt.X2PxSLP(SLP.RasterSize.XMin)
        Dim x4 As Double = clsObjekt.X2PxSLP(SLP.RasterSize.XMax) + 150
        Dim yPE As Double = clsObjekt.Y2PxSLP(SLP.RasterSize.YMax) - 30

        Dim d As New System.Windows.Media.DrawingVisual
        Dim dc As DrawingContext = d.RenderOpen

        dc.DrawLine(x2, yPE, x4, yPE, SLPTheme.Pen)
        dc.DrawTextEx("PE", New Point(x2 - 52, yPE - 12), 50, FontWeights.Normal, Brushes.Black, SLPTheme.FontSizeElement + 2, TextAlignment.Right, False)

        ' The feed, the PE connection and the outgoing lines are drawn only when the plan has a
        ' root element.
        If Not SLP.ObjektRootSLP Is Nothing Then
            drawPEAufschaltung(dc, x2, yPE)
            drawEingang(dc, yPE)
            drawPlanAbgaenge(dc, yPE)
        End If

        dc.Close()
        Return d
    End Function

    ''' <summary>
    ''' Stromlaufplan lang, Zeichnet die Aufschaltung auf pe oder das vorletzte Element (oder wenn keins vorhanden ist das letzte element) in Pen schiene
    ''' </summary>
    Private Sub drawPEAufschaltung(dc As DrawingContext, pe_xMin As Double, pe_y As Double)
        ' With no PEN connection object, the connection is drawn at the root element's column,
        ' offset by the bar start and 100 px.
        Dim p As clsObjekt = SLP.ObjektPENAufschaltung
        If p Is Nothing Then
            Dim x1__ As Double = pe_xMin + clsObjekt.X2PxSLP(SLP.ObjektRootSLP.SLPKoordinateX) + 100
            Dim ySLP As Double = clsObjekt.Y2PxSLP(2)

            'wenn der eingang aus richtung -1 kommt die pen schiene verlängern
            'da die Aufschaltung sonst am letzten element erfolgt
            If SLP.GetEingangRichtung() = -1 Then
                ' A feed coming from direction -1 gets a line up to row 2. Otherwise only a 50 px
                ' stub is drawn below the bar. A dot marks the joint on the bar in both cases.
                dc.DrawLine(x1__, pe_y, x1__, ySLP, SLPTheme.Pen)
            Else
                dc.DrawLine(x1__, pe_y, x1__, pe_y + 50, SLPTheme.Pen)
            End If
            dc.DrawEllipse(Brushes.Black, Nothing, New Point(x1__, pe_y), 3, 3)

        Else
            ' With a connection object, a line runs from the bar to a point 100 px right of and 80
            ' px below that object's cell origin, with dots at both ends.
            Dim x1 As Double = clsObjekt.X2PxSLP(p.SLPKoordinateX) + 100
            Dim y1 As Double = clsObjekt.Y2PxSLP(p.SLPKoordinateY) + 80

            dc.DrawLine(x1, pe_y, x1, y1, SLPTheme.Pen)
            dc.DrawEllipse(Brushes.Black, Nothing, New Point(x1, pe_y), 3, 3)
            dc.DrawEllipse(Brushes.Black, Nothing, New Point(x1, y1), 3, 3)
        End If
    End Sub


    Private Sub drawPlanAbgaenge(dc As DrawingContext, pe_y As Double)
        ' Two kinds of outgoing lines are drawn: branches marked as plan outputs, and every output
        ' of a distribution that is marked as a plan output.
        For Each obj As clsObjekt In SLP.Elemente
            If TypeOf (obj) Is clsZweig Then
                Dim zweig As clsZweig = DirectCast(obj, clsZweig)
                If zweig.SLPIsPlanAbgang Then
                    'ermitteln in welche richtung der eingang geht
                    Dim EingangRichtung As Integer = 1
                    Dim verteilung As clsVerteilung = Nothing
                    ' The direction defaults to 1 and is taken from the distribution terminal that
                    ' feeds this branch, when one is found.
                    If zweig.Get_ConnectionIN(verteilung) Then
                        Dim klemme As Short = 1  'verteiler klemme in die von außen reingegangen wird
                        ' KlemmeNachObjekt sets klemme by reference, and the value is 1-based, so
                        ' klemme - 1 is passed to SLPRichtungAbgang.
                        If verteilung.KlemmeNachObjekt(zweig, klemme) Then
                            EingangRichtung = verteilung.SLPRichtungAbgang(klemme - 1)
                        End If
                    End If

                    Dim yOffset As Integer = 0
                    ' A branch with no objects and a zero-length cable is drawn one row above its
                    ' cell for direction 1, or one row below it otherwise.
                    If zweig.Objekte_ohne_Leitung.Count = 0 AndAlso zweig.Leitung.Param_Laenge = 0.0 Then
                        If EingangRichtung = 1 Then
                            yOffset = -1
                        Else
                            yOffset = 1
                        End If
                    End If

                    drawPlanAbgang(dc, zweig, EingangRichtung, pe_y, zweig.SLPKoordinateX, zweig.SLPKoordinateY + yOffset, zweig.Verschaltung, False)
                End If


            ElseIf TypeOf (obj) Is clsVerteilung Then
                Dim verteilung As clsVerteilung = DirectCast(obj, clsVerteilung)
                ' Each output uses its own column, direction and wiring, on the distribution's
                ' row.
                For i As Integer = 0 To verteilung.Anzahl_Out - 1
                    Dim v = verteilung.Out_Objekte(i)
                    If v.SLP_IsPlanAbgang Then
                        drawPlanAbgang(dc, v.Objekt, v.SLP_Richtung, pe_y, verteilung.SLPAbgangKoordinateX(i), verteilung.SLPKoordinateY, verteilung.GetVerschaltungAbgang(i), False)
                    End If
                Next
            End If
        Next
    End Sub

    Private Sub drawEingang(dc As DrawingContext, pe_y As Double)
        ' The feed uses the plan's input wiring and direction, drawn from the object connected to
        ' the root's input.
        Dim VerschaltungEingang As clsVerschaltung = SLP.GetEingangVerschaltung()

        Dim objEingangSLP = SLP.ObjektRootSLP

        'Die Koordinaten für die Verschaltung des Eingangs ermitteln
        'da sich die Koordinaten des root elements bei Änderungen an einem Schienenzweig später auch ändern können
        Dim objEingangVerschaltung As clsObjekt = objEingangSLP
        ' For a branch root, the position is taken from the first branch object (indices start at
        ' 1) whose plan ID matches this plan; if none matches, the root itself is used.
        If TypeOf objEingangSLP Is clsZweig Then
            Dim zweig = DirectCast(objEingangSLP, clsZweig)
            For iz As Integer = 1 To zweig.AnzahlObjekte
                If zweig.ZweigObjekt(CShort(iz)).VerteilerplanID = SLP.Verteilerplan.ID Then
                    objEingangVerschaltung = zweig.ZweigObjekt(CShort(iz))
                    Exit For
                End If
            Next
        End If

        Dim objIN As clsObjekt = Nothing
        ' The root must implement IConnectIN, or DirectCast throws. Nothing is drawn when its
        ' input has no connection.
        If DirectCast(objEingangSLP, clsObjekt.IConnectIN).Get_ConnectionIN(objIN) Then
            drawPlanAbgang(dc, objIN, SLP.GetEingangRichtung(), pe_y, objEingangVerschaltung.SLPKoordinateX, objEingangVerschaltung.SLPKoordinateY, VerschaltungEingang, True)
        End If
    End Sub

    ''' <summary>
    ''' zeichnet die Leitungen eines Ausganges vom PE zum Objekt
    ''' </summary>
    Private Sub drawPlanAbgang(dc As DrawingContext,
                               abgangObjekt As clsObjekt,
                               abgangRichtung As Integer,
                               pe_y As Double,
                               kxAbgang As Integer,
                               kyAbgang As Integer,
                               verschaltungAbgang As clsVerschaltung,
                               isEingang As Boolean  'isEingang ist true wenn es sich beim abgang um den zum aktuellen SLP hingehenden eingang (SLP.ObjektIN) handelt
                              )
        ' Only a branch has a cable. Only a branch or a consumer can add a PE link, taken from its
        ' own wiring.
        Dim pe_zielX As Double = clsObjekt.X2PxSLP(kxAbgang)

        Dim leitung As clsLeitung = Nothing
        Dim mitPE As Boolean = False

        Dim zweig As clsZweig = Nothing
        Dim verbraucher As clsVerbraucher = Nothing
        Dim einspeisung As clsNetzeinspeisung = Nothing
        Dim verteilung As clsVerteilung = Nothing
        If Not abgangObjekt Is Nothing Then
            If TypeOf (abgangObjekt) Is clsZweig Then
                zweig = DirectCast(abgangObjekt, clsZweig)
                leitung = zweig.Leitung
                mitPE = zweig.Verschaltung.HasPE
            ElseIf TypeOf (abgangObjekt) Is clsVerbraucher Then
                verbraucher = DirectCast(abgangObjekt, clsVerbraucher)
                leitung = Nothing
                mitPE = verbraucher.Verschaltung.HasPE
            ElseIf TypeOf (abgangObjekt) Is clsNetzeinspeisung Then
                einspeisung = DirectCast(abgangObjekt, clsNetzeinspeisung)
            ElseIf TypeOf (abgangObjekt) Is clsVerteilung Then
                verteilung = DirectCast(abgangObjekt, clsVerteilung)
            End If
        End If

        Dim info As String = GetLeitungBezeichnung(leitung)

        Dim knotText As String = ""
        If Not zweig Is Nothing Then
            knotText = GetKnotenBezeichnung(zweig, isEingang)
        ElseIf Not verbraucher Is Nothing Then
            knotText = verbraucher.Name
        End If

        Dim text As String = ""
        ' The name and cable text are shown on two lines. Without either, an infeed shows
        ' "Netzeinspeisung" and a distribution shows its name; anything else shows no text.
        If Not String.IsNullOrWhiteSpace(info) OrElse Not String.IsNullOrWhiteSpace(knotText) Then
            text = Trim(knotText) + vbNewLine + Trim(info)
        ElseIf Not einspeisung Is Nothing Then
            text = "Netzeinspeisung"
        ElseIf Not verteilung Is Nothing Then
            text = verteilung.Param_Name
        End If

        ' Direction 1 runs down to 50 px below the PE bar. The other direction runs up to the
        ' pixel row of cell 2.
        Dim pe_xy2 As Double = pe_y + 50
        Dim maxKY As Integer = SLP.RasterSize.YMax
        Dim pe_y2 As Double = clsObjekt.Y2PxSLP(2)
        Dim yMinTextToCell2 As Integer = 2

        If abgangRichtung = 1 Then
            ' normaler abgang 
            ' zu zeichnende abgangleitung(en) ermitteln
            Dim pe_x As Double = pe_zielX

            ' Conductors start one row below the output's row, so they leave from the bottom of
            ' that cell.
            drawAbgangLeiter(dc, verschaltungAbgang, pe_x, clsObjekt.Y2PxSLP(kyAbgang + 1), pe_xy2)

            'ggf. Verbindungsleitung zum PE malen
            If mitPE AndAlso Not isEingang Then
                ' The PE link sits 100 px right of the output and is dropped for the feed, which
                ' gets its PE connection from drawPEAufschaltung.
                Dim pe_verb_x As Double = pe_x + 100
                dc.DrawLine(pe_verb_x, pe_y, pe_verb_x, pe_xy2, SLPTheme.Pen)
                dc.DrawEllipse(Brushes.Black, Nothing, New Point(pe_verb_x, pe_y), 3, 3)
            End If

            ' namen des abgangs an jeden abgang dranmalen
            If Not String.IsNullOrWhiteSpace(text) AndAlso isCellVisible(kxAbgang, maxKY) Then
                ' The 250 px text box is centred 60 px right of the output. The label appears only
                ' if the output's column and the plan's last row are both visible.
                dc.DrawTextEx(text, New Point(pe_x + 60 - 250 * 0.5, pe_xy2 + 5), 250, FontWeights.Normal, Brushes.MediumBlue, SLPTheme.FontSizeAbgang, TextAlignment.Center, False)
            End If
        Else
            'gegenrichtung ausgang
            Dim pe_x As Double = pe_zielX

            ' In the opposite direction the conductors start at the output's own row, and the
            ' label goes 35 px above row 2, shown only if row 2 is visible in that column.
            drawAbgangLeiter(dc, verschaltungAbgang, pe_x, clsObjekt.Y2PxSLP(kyAbgang), pe_y2)

            'ggf. Verbindungsleitung zum PE malen
            If mitPE AndAlso Not isEingang Then
                Dim pe_verb_x As Double = pe_x + 100
                dc.DrawLine(pe_verb_x, pe_y, pe_verb_x, pe_y2, SLPTheme.Pen)
                dc.DrawEllipse(Brushes.Black, Nothing, New Point(pe_verb_x, pe_y), 3, 3)
            End If

            ' namen des abgangs an jeden abgang dranmalen
            If Not String.IsNullOrWhiteSpace(text) AndAlso isCellVisible(kxAbgang, yMinTextToCell2) Then
                dc.DrawTextEx(text, New Point(pe_x + 60 - 250 * 0.5, pe_y2 - 35), 250, FontWeights.Normal, Brushes.MediumBlue, SLPTheme.FontSizeAbgang, TextAlignment.Center, False)
            End If
        End If
    End Sub

    Private Sub drawAbgangLeiter(dc As DrawingContext, verschaltung As clsVerschaltung, xStart As Double, yStart As Double, yEnd As Double)
        ' PE conductors are skipped because PE is drawn separately. Every other conductor is a
        ' vertical line placed 20 px per index, so index 2 sits at xStart + 40.
        For Each linfo In verschaltung.GetLeiterInfo()
            If Not linfo.IsPE Then
                Dim x = xStart + linfo.Index * 20
                dc.DrawLine(x, yStart, x, yEnd, SLPTheme.Pen)
            End If
        Next
    End Sub

    Private Function createAchseH() As DrawingVisual
        ' Draws a column-number ruler. It is shifted by the negative horizontal scroll offset plus
        ' the scaled top-left offset, so it lines up with the scrolled drawing only until the next
        ' rebuild.
        Dim drawv As New System.Windows.Media.DrawingVisual
        Dim dc As DrawingContext = drawv.RenderOpen()

        Dim step_w As Double = Netzeditor.clsDef.SLP_CELL_WIDTH
        Dim h1 As Double = Me.CanvasAchseH.Height
        Dim h2 As Double = 18

        Dim text_x As Double = 0

        Dim addnum As Integer = 1
        'PushTransform ist glaub ich technisch notwendig um die text pixeldaten in device-independent pixel umzurechnen
        dc.PushTransform(New TranslateTransform(-AreaScroller.HorizontalOffset + (Drawing.TopLeftOffset.X * Drawing.ZoomFactorReal), 0))
        ' Ticks are placed one cell width apart, starting at 1. Int(addnum / step_w) + 1 gives 1
        ' for the first tick and 2 for the second. With a visible range starting at XMin = 3 the
        ' labels start at 3, and the loop stops past XMax.
        While (addnum < GetDrawArea().Width)
            Dim num As Integer = Int(addnum / step_w) + 1

            If Not SichtbareZellen Is Nothing Then
                num += SichtbareZellen.XMin - 1
                If num > SichtbareZellen.XMax Then
                    Exit While
                End If
            End If

            ' Tick positions are in unscaled units, multiplied by the real zoom only when drawn.
            Dim px2 As Double = addnum * Drawing.ZoomFactorReal
            dc.DrawLine(px2, h1 - h2, px2, h1, VAPTheme.PenLight)
            dc.DrawTextCentered(num.ToString(), New Point(px2, h1 - h2 + 2), step_w * Drawing.ZoomFactorReal, FontWeights.Normal, 10, False)

            addnum += step_w
            text_x = addnum
        End While

        ' The frame lines end at the last tick position reached. If the loop never runs, text_x
        ' stays 0 and they have no length.
        dc.DrawLine(0, h1 - h2, text_x * Drawing.ZoomFactorReal, h1 - h2, VAPTheme.PenLight)
        dc.DrawLine(text_x * Drawing.ZoomFactorReal, h1 - h2, text_x * Drawing.ZoomFactorReal, h1, VAPTheme.PenLight)

        dc.DrawLine(0, h1, text_x * Drawing.ZoomFactorReal, h1, VAPTheme.PenLight)

        dc.Pop()
        dc.Close()
        Return drawv
    End Function

    Private Sub StromlaufplanCtrl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

    Private Sub AreaScroller_PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles AreaScroller.PreviewMouseDown
        ' The point is taken relative to Drawing, which is the space GetSelectionForPoint works
        ' in.
        Dim pt As Point = e.GetPosition(Drawing)

        ' Only presses inside the scroller's viewport count, so clicks on the scroll bars reach
        ' them normally.
        Dim rect As New Rect(0, 0, AreaScroller.ViewportWidth, AreaScroller.ViewportHeight)
        If rect.Contains(e.GetPosition(AreaScroller)) Then
            'linke Maustaste
            Me.Selection = Me.GetSelectionForPoint(pt)
            ' Any button sets the selection first. A right click then opens the window's context
            ' menu, which requires Fenster to be set.
            If e.ChangedButton = Input.MouseButton.Right Then
                'rechte Maustaste
                Me.Fenster.ShowContextMenu()
            ElseIf e.ChangedButton = Input.MouseButton.Left Then
                'Maus wird als Linksklick angesehen
            End If
            ' Marking the event handled stops the scroller from processing the press itself.
            e.Handled = True
        End If
    End Sub

    Private Sub AreaScroller_PreviewMouseMove(sender As Object, e As Input.MouseEventArgs) Handles AreaScroller.PreviewMouseMove
        Dim p As Point = e.GetPosition(Drawing)
        ' Each move re-evaluates the object under the pointer for the info box.
        updateObjektInfo(p)
    End Sub

    Private Sub AreaScroller_PreviewMouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles AreaScroller.PreviewMouseUp
        Dim p As Point = e.GetPosition(Drawing)
        ' The event is marked handled only when the pressed flag is set. The flag is cleared and
        ' mouse capture released on every release.
        If _leftMouseButtonPressed Then
            e.Handled = True
        End If
        _leftMouseButtonPressed = False
        AreaScroller.ReleaseMouseCapture()
    End Sub

    Private Sub AreaScroller_PreviewMouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles AreaScroller.PreviewMouseDoubleClick
        Dim rect As New Rect(0, 0, AreaScroller.ViewportWidth, AreaScroller.ViewportHeight)
        If rect.Contains(e.GetPosition(AreaScroller)) Then
            If Selection IsNot Nothing AndAlso Selection.Objekt IsNot Nothing Then
                If TypeOf (Selection) Is SLPEingangSelection Then
                    ' Tells the net editor which connection to edit: 0 for the input, or output
                    ' index + 1, matching the node numbers in updateObjektInfo.
                    CType(Selection.Objekt.Netz.NetzBefehle, clsNetzBearbeiten).BezugsPosition = 0
                ElseIf TypeOf (Selection) Is SLPAusgangSelection Then
                    CType(Selection.Objekt.Netz.NetzBefehle, clsNetzBearbeiten).BezugsPosition = CType(Selection, SLPAusgangSelection).Ausgang + 1
                End If

                ' The plan is redrawn only when Edit reports True.
                If Selection.Objekt.Edit(Me.Fenster) Then
                    Me.Refresh()
                End If
                e.Handled = True
            End If
            _leftMouseButtonPressed = False
            AreaScroller.ReleaseMouseCapture()
        End If
    End Sub

    Private Sub AreaScroller_LostFocus(sender As Object, e As RoutedEventArgs) Handles AreaScroller.LostFocus
        _leftMouseButtonPressed = False
    End Sub

    Private Sub AreaScroller_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles AreaScroller.ScrollChanged
        ' The ruler stores the scroll offset when it is built, so it must be rebuilt after every
        ' scroll.
        refreshAchsen()
    End Sub


    Private Sub _SLP_PropertyChanged(sender As System.Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _SLP.PropertyChanged
        ' Only zoom and axis visibility are handled; both change the ruler, so it is rebuilt.
        ' Other plan property changes are ignored here.
        If e.PropertyName = "ZoomFactor" Then
            Drawing.ZoomFactor = Me.SLP.ZoomFactor
            refreshAchsen()
        ElseIf e.PropertyName = "IsAchsenVisible" Then
            Drawing.IsAchsenVisible = Me.SLP.IsAchsenVisible
            refreshAchsen()
        End If
    End Sub
End Class
