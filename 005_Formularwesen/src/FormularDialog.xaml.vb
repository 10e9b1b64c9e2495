' Shows a set of form groups as a scrollable, zoomable column of page previews and lets the user
' navigate them, print them, change format and orientation, and export the current form as text.
' The constructor stores the groups, and Window_Loaded calls refreshFormulare. refreshFormulare
' reloads the selected groups and calls updateSeiten, which rebuilds PanelPages and the _Seiten
' list, and then fits the zoom. The current page index is shared by the navigation commands, the
' scroll tracking and the per-form main menu. Every change to it scrolls the view and rebuilds
' that menu. Printing hands the same _Seiten entries to a DocumentPaginator, which rotates and
' lays out their inner borders and resets them afterwards.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input

''' <summary>
''' Implements INotifyPropertyChanged so that bindings follow AktuelleSeiteIndex,
''' AktuelleSeiteNummer and AnzahlSeiten, which are raised by hand through NotifyPropertyChanged.
''' </summary>
Public Class FormularDialog : Inherits System.Windows.Window : Implements System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' The zoom range and step apply to the LayoutTransform of PanelPages. PRINT_DPI sets the
    ''' bitmap resolution in generateBitmapFromSeite, where WPF units of 1/96 inch are scaled by
    ''' 300/96.
    ''' </summary>
    Private Const MIN_ZOOM As Double = 0.3
    Private Const MAX_ZOOM As Double = 5
    Private Const ZOOM_STEP As Double = 0.1
    Private Const PRINT_DPI As Double = 300

    ''' <summary>
    ''' Zoomfaktor für die Ansicht
    ''' </summary>
    ''' <remarks></remarks>
    Private _zoom As Double = 1

    ''' <summary>
    ''' Anzahl der Menüeinträge des Hauptmenüs, wenn noch kein Formular geöffnet ist.
    ''' </summary>
    ''' <remarks></remarks>
    Private StartHauptmenuItemsCount As Integer

    ''' <summary>
    ''' Liste der Formulargruppen
    ''' </summary>
    ''' <remarks></remarks>
    Private _FormularGruppen As List(Of FormularGruppe)

    ''' <summary>
    ''' Enthält alle Seiten, die nach Berücksichtigung aller Selections dargestellt werden sollen.
    ''' </summary>
    ''' <remarks></remarks>
    Private _Seiten As List(Of FormularSeite)

    ''' <summary>
    ''' Index der momentan aktiven Seite. -1 = Keine aktive Seite.
    ''' </summary>
    ''' <remarks></remarks>
    Private _AktuelleSeiteIndex As Integer = -1

    ''' <summary>
    ''' Index der in PanelPages aktuell sichtbaren Seite bzw. existierende Seite.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AktuelleSeiteIndex() As Integer
        Get
            ' The stored index can be left above the end after a rebuild with fewer pages, so the
            ' getter clamps it. For example, a field of 5 with 3 pages reads as 2, and with no
            ' pages at all it reads as -1.
            If _Seiten IsNot Nothing AndAlso _AktuelleSeiteIndex > _Seiten.Count - 1 Then
                Return _Seiten.Count - 1
            Else
                Return _AktuelleSeiteIndex
            End If
        End Get
        Set(ByVal value As Integer)
            ' The comparison is made against the unclamped field. Setting the value the field
            ' already holds therefore does nothing, so there is no scrolling and no menu rebuild.
            If value <> _AktuelleSeiteIndex Then
                If _Seiten Is Nothing Then
                    ' Without a page list no page can be current, whatever value was requested.
                    _AktuelleSeiteIndex = -1
                Else
                    ' Begrenze die ermittelten Seitenindex 
                    ' a) auf das Intervall [0,SeitenAnzahl-1]
                    ' b) falls es noch keine Seiten gibt auf -1
                    _AktuelleSeiteIndex = Math.Max(-1, Math.Min(value, _Seiten.Count - 1))
                End If
                'Scrollen zur aktuellen Seite
                scrollToPage(_AktuelleSeiteIndex)
                'Hat sich etwas geändert, dann rufe den Eventhandler auf.
                NotifyPropertyChanged("AktuelleSeiteIndex")
                ' AktuelleSeiteNummer is derived from the index, so its bindings must be notified
                ' as well.
                NotifyPropertyChanged("AktuelleSeiteNummer")

                ' Hauptmenü der aktuellen Seite anzeigen
                refreshFormularMenu()
            End If
        End Set
    End Property


    ''' <summary>
    ''' This is the 1-based view of AktuelleSeiteIndex for display. Index -1 shows as 0, and setting
    ''' 3 selects index 2 through the clamping setter.
    ''' </summary>
    Public Property AktuelleSeiteNummer() As Integer
        Get
            Return AktuelleSeiteIndex + 1
        End Get
        Set(ByVal value As Integer)
            AktuelleSeiteIndex = value - 1
        End Set
    End Property

    ''' <summary>
    ''' Liefert das Formular, das aktuell sichtbar ist oder Nothing wenn kein Formular sichtbar ist.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property AktuelleSeite() As FormularSeite
        Get
            ' The -1 test uses the raw field, but the lookup goes through the clamping getter, so
            ' a stale index beyond the end returns the last page.
            If _AktuelleSeiteIndex = -1 Then
                Return Nothing
            Else
                Return _Seiten(AktuelleSeiteIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Liefert die Gruppe, die aktuell sichtbar ist.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property AktuelleGruppe() As FormularGruppe
        Get
            ' The group comes from the current page, so it is Nothing whenever no page is current.
            If AktuelleSeite Is Nothing Then
                Return Nothing
            Else
                Return AktuelleSeite.Gruppe
            End If
        End Get
    End Property

    ''' <summary>
    ''' Anzahl Seiten, die nach Berücksichtigung der Selections dargestellt werden.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AnzahlSeiten() As Integer
        Get
            ' This is 0 before the first rebuild and also while the window is not loaded, because
            ' updateSeiten leaves _Seiten as Nothing in that case.
            If _Seiten Is Nothing Then
                Return 0
            Else
                Return _Seiten.Count
            End If
        End Get
    End Property

    ''' <summary>
    ''' The groups are kept by reference. Format and orientation changes write into their Konfig,
    ''' and refreshFormulare reloads them.
    ''' </summary>
    Public Sub New(ByVal Gruppen As List(Of FormularGruppe))
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' This is read after InitializeComponent, so it counts only the menu entries defined in
        ' XAML. refreshFormularMenu later removes everything beyond this count.
        Me.StartHauptmenuItemsCount = Hauptmenu.Items.Count

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _FormularGruppen = Gruppen
    End Sub


    ''' <summary>
    ''' Reloads and redisplays all pages. The wait cursor is set globally through
    ''' Mouse.OverrideCursor and cleared again at the end.
    ''' </summary>
    Private Sub refreshFormulare()
        Mouse.OverrideCursor = Cursors.Wait

        ' Only selected groups reload their forms. updateSeiten also skips unselected groups, so
        ' their pages disappear from the view.
        For Each gruppe As FormularGruppe In _FormularGruppen
            If gruppe.IsSelected Then
                gruppe.RefreshFormulare()
            End If
        Next

        'Berechnen, welche Formulare sichtbar sind und diese einfügen.
        updateSeiten()

        ' After a rebuild, the first page is fitted completely into the scroll area.
        groesseAnpassen(enmAnpassung.Groesse)

        Mouse.OverrideCursor = Nothing
    End Sub

    Private Enum enmAnpassung
        keine
        Groesse
        Breite
        Hoehe
    End Enum

    ''' <summary>
    ''' Computes _zoom so that the current page's PageSize fits the PageScroller viewport, either
    ''' entirely, by width or by height. With keine, the zoom is left unchanged and only clamped.
    ''' Nothing happens while no page is current.
    ''' </summary>
    Private Sub groesseAnpassen(ByVal Anpassung As enmAnpassung)
        If AktuelleSeite Is Nothing Then Exit Sub
        Dim Formular As IFormular
        Dim AbstandVertikal As Double
        Dim AbstandHorizontal As Double

        Formular = AktuelleSeite.Formular

        'Bestimmen, wieviel Platz das Frame zum Rand und zum Formular hat.
        AbstandVertikal = 30 + AktuelleSeite.ViewBorder.Margin.Top + AktuelleSeite.ViewBorder.Margin.Bottom
        AbstandHorizontal = 30

        Select Case Anpassung
            Case enmAnpassung.Groesse
                ' For example, a viewport of 800 x 600 and a page of 794 x 1123 give 800/824 =
                ' 0.97 by width and 600/1173 = 0.51 by height. The smaller value, 0.51, is used so
                ' that the whole page is visible.
                _zoom = Math.Min(PageScroller.ActualWidth / (Formular.PageSize.Width + AbstandHorizontal), _
                                 PageScroller.ActualHeight / (Formular.PageSize.Height + AbstandVertikal))
            Case enmAnpassung.Breite
                _zoom = PageScroller.ActualWidth / (Formular.PageSize.Width + AbstandHorizontal)
            Case enmAnpassung.Hoehe
                _zoom = PageScroller.ActualHeight / (Formular.PageSize.Height + AbstandVertikal)
        End Select

        ' The result is kept within 0.3 to 5 even for very small or very large viewports, and also
        ' for a viewport that has not yet been measured and has a size of 0.
        If _zoom < MIN_ZOOM Then _zoom = MIN_ZOOM
        If _zoom > MAX_ZOOM Then _zoom = MAX_ZOOM

        RefreshScaleTransforms()
    End Sub

    ''' <summary>
    ''' Discards all page visuals and rebuilds one framed preview per form of every selected group,
    ''' in group order. It then repairs the current index, the per-form menu and the format
    ''' checkmarks, and raises AnzahlSeiten.
    ''' </summary>
    Private Sub updateSeiten()
        'Vor Einmischen der Formulare leeren
        PanelPages.Children.Clear()
        _Seiten = Nothing

        ' Pages are only built for a loaded window. This is why the first refreshFormulare call
        ' runs from Window_Loaded.
        If Not Me.IsLoaded OrElse _FormularGruppen Is Nothing OrElse _FormularGruppen.Count = 0 Then Exit Sub

        Dim i, c As Integer

        'Anzahl der sichtbaren Seiten ermitteln
        i = 0
        c = 0
        ' A first pass counts the pages, so that every page can be created knowing its own number
        ' and the total. Two selected groups with 2 and 3 forms give c = 5.
        For Each gruppe As FormularGruppe In _FormularGruppen
            If gruppe.IsSelected Then
                'Alle Seiten der Gruppe zählen
                For Each Formular As IFormular In gruppe.Formulare
                    c += 1
                Next
            End If
        Next

        'Seiten erzeugen und einfügen
        _Seiten = New List(Of FormularSeite)
        For Each gruppe As FormularGruppe In _FormularGruppen
            If gruppe.IsSelected Then
                'Alle Seiten der Gruppe in die Formularliste einfügen
                For Each Formular As IFormular In gruppe.Formulare
                    ' i is the 1-based running page number across all groups, so it runs 1..5 in
                    ' the example above.
                    i += 1

                    'Rand
                    '------------------------------------------------------------------
                    Dim recVorlage As New Border
                    ' The outer frame is later stored as ViewBorder. Its 10-unit vertical margin
                    ' separates the pages and enters the fit calculation in groesseAnpassen.
                    recVorlage.BorderBrush = New SolidColorBrush(Color.FromRgb(32, 32, 32))
                    ' The border is 1 unit on the left and top and 2 units on the right and
                    ' bottom.
                    recVorlage.BorderThickness = New Thickness(1, 1, 2, 2)
                    recVorlage.Padding = New Thickness(0)
                    recVorlage.HorizontalAlignment = HorizontalAlignment.Center
                    recVorlage.VerticalAlignment = VerticalAlignment.Center
                    recVorlage.ClipToBounds = True
                    recVorlage.Margin = New Thickness(0, 10, 0, 10)

                    'Page Erzeuge Element, welches das Formular Print enthält
                    Dim dsec As FrameworkElement = Formular.CreatePage(i, c, gruppe.Projekt)

                    'Frame ohne Navigation
                    Dim myFrameS As New Frame()
                    ' The content is the element returned by CreatePage(i, c, gruppe.Projekt),
                    ' that is, page i of c for this group's project. It is hosted in a Frame with
                    ' the navigation UI hidden.
                    myFrameS.Content = dsec
                    myFrameS.Margin = New Thickness(0)
                    myFrameS.NavigationUIVisibility = Navigation.NavigationUIVisibility.Hidden


                    '------------------------------------------------------------------
                    'Objekte für die Darstellung der Seite
                    Dim vs As Viewbox
                    Dim bd As Border
                    ' In the training edition, an AusbildungsVersion element is placed in the same
                    ' Grid cell after the frame, so it is drawn over the form. In both cases a
                    ' Viewbox scales the content to the space it receives.
                    If InstromKernel.Anwendung.Ausbildungsversion Then
                        Dim gP As New Grid
                        gP.Children.Add(myFrameS)
                        gP.Children.Add(New AusbildungsVersion)
                        vs = New Viewbox()
                        vs.Child = gP
                    Else
                        vs = New Viewbox()
                        vs.Child = myFrameS
                    End If

                    ' This inner border is passed to FormularSeite as PrintBorder. Printing
                    ' rotates it and lays it out on its own, separately from the outer frame.
                    bd = New Border()
                    bd.HorizontalAlignment = HorizontalAlignment.Center
                    bd.VerticalAlignment = VerticalAlignment.Center
                    bd.ClipToBounds = True
                    bd.Child = vs

                    recVorlage.Child = bd

                    'Rahmen in Panel einfügen
                    PanelPages.Children.Add(recVorlage)

                    'Page zu Liste anfügen.
                    _Seiten.Add(New FormularSeite(dsec, bd, Formular, gruppe, recVorlage))
                Next
            End If
        Next

        ' The single-page print entry is only offered when there is more than one page.
        If PanelPages.Children.Count > 1 Then
            DruckenSeiteMenuItem.Visibility = Windows.Visibility.Visible
        Else
            DruckenSeiteMenuItem.Visibility = Windows.Visibility.Collapsed
        End If

        'Seitenindex setzen.
        If _Seiten.Count = 0 Then
            ' The setter does nothing if the field is already -1, so the index stays at -1 either
            ' way.
            AktuelleSeiteIndex = -1
        ElseIf AktuelleSeiteIndex = -1 Then
            ' The first rebuild with pages selects page 0 through the setter, which scrolls to it
            ' and builds its menu.
            AktuelleSeiteIndex = 0
        Else
            ' Same index after a rebuild: the setter does not run, so bind menu and view to the new page.
            scrollToPage(AktuelleSeiteIndex)
            refreshFormularMenu()
        End If


        'Format des aktuellen Formulars anzeigen
        Dim AktFormat As Formulare.Formate = getFormat()
        MenuFormatA1.IsChecked = (AktFormat = Formulare.Formate.A1)
        MenuFormatA2.IsChecked = (AktFormat = Formulare.Formate.A2)
        MenuFormatA3.IsChecked = (AktFormat = Formulare.Formate.A3)
        MenuFormatA4.IsChecked = (AktFormat = Formulare.Formate.A4)

        ' The page count is raised last, after the list and the index are consistent.
        NotifyPropertyChanged("AnzahlSeiten")
    End Sub

    ''' <summary>
    ''' Replaces the form-specific part of the main menu with the menu of the current page's form,
    ''' if that form implements IMenuFormular, and enables the text export entry according to the
    ''' form's TextExport_CanExecute.
    ''' </summary>
    Private Sub refreshFormularMenu()
        If AktuelleSeite Is Nothing Then
            Exit Sub
        End If

        Dim Formular As IFormular = AktuelleSeite.Formular

        ' Bestehende Menüitems des Projektmenüs löschen
        While Hauptmenu.Items.Count > StartHauptmenuItemsCount
            ' Entries are removed from the end until only the XAML entries counted in the
            ' constructor remain.
            Hauptmenu.Items.RemoveAt(Hauptmenu.Items.Count - 1)
        End While

        If TypeOf Formular Is IMenuFormular Then
            Hauptmenu.Items.Add(DirectCast(Formular, IMenuFormular).GetMenu)
        End If

        ' Enabled des TXTExport-Menus anhand des aktuellen Formulars bestimmen
        TXTExportMenuItem.IsEnabled = (AktuelleSeite IsNot Nothing AndAlso AktuelleSeite.Formular.TextExport_CanExecute)
    End Sub

    Private Sub RefreshScaleTransforms()
        ' A LayoutTransform takes part in layout, so the ScrollViewer's extent grows and shrinks
        ' with the zoom, which a RenderTransform would not do.
        PanelPages.LayoutTransform = New ScaleTransform(_zoom, _zoom)
    End Sub

    ''' <summary>
    ''' Links one displayed page to its data. Page is the element from CreatePage, PrintBorder is
    ''' the inner border around the Viewbox, ViewBorder is the outer frame placed in PanelPages, and
    ''' Gruppe is the group the form came from.
    ''' </summary>
    Private Class FormularSeite
        Private _Page As FrameworkElement
        ''' <summary>
        ''' Die Seite
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Page() As FrameworkElement
            Get
                Return _Page
            End Get
        End Property

        Private _Formular As IFormular
        ''' <summary>
        ''' Das Formular
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Formular() As IFormular
            Get
                Return _Formular
            End Get
        End Property

        Private _PrintBorder As Border
        ''' <summary>
        ''' Der Rand, in den das Formular eingebunden ist.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property PrintBorder() As Border
            Get
                Return _PrintBorder
            End Get
        End Property

        Private _Gruppe As FormularGruppe
        ''' <summary>
        ''' Die Gruppe des Formulars.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Gruppe() As FormularGruppe
            Get
                Return _Gruppe
            End Get
        End Property

        Private _ViewBorder As Border
        ''' <summary>
        ''' Der Rand, in den das Formular eingefügt ist.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ViewBorder() As Border
            Get
                Return _ViewBorder
            End Get
        End Property

        Public Sub New(ByVal page As FrameworkElement, ByVal printBorder As Border, ByVal formular As IFormular, ByVal gruppe As FormularGruppe, ByVal viewBorder As Border)
            _Page = page
            _Formular = formular
            _PrintBorder = printBorder
            _Gruppe = gruppe
            _ViewBorder = viewBorder
        End Sub
    End Class

    ''' <summary>
    ''' Das Formular in einen Printobjekt umwandeln
    ''' </summary>
    ''' <param name="pageMargin">Abstand, der ausgespart werden sollte, angegeben in 1/96 Inch</param>
    ''' <returns>Das gerenderte Layout vom Typ RenderTargetBitmap.</returns>
    ''' <remarks></remarks>
    Private Function generateBitmapFromSeite(ByVal seite As FormularSeite, _
                                             ByVal pageMargin As Thickness) As Object
        ' Temporarily pads the inner border by the page margin, lays it out, and renders the form
        ' in print mode into a 300 dpi bitmap sized from PageSize. For example, a width of 794
        ' units gives 794 * 300 / 96 = 2481 pixels. Afterwards it restores display mode and zero
        ' padding and updates the layout again.
        Dim vb As Border = seite.PrintBorder
        'Den Rand auf dem Formular gewissermassen als Druckbereich simulieren.
        vb.Padding = New Thickness(pageMargin.Left, pageMargin.Top, pageMargin.Right, pageMargin.Bottom)
        vb.Measure(New Size(vb.Width, vb.Height))
        vb.Arrange(New Rect(vb.DesiredSize))

        Dim formular As IFormular = seite.Formular
        ' Print mode is switched on only for the duration of the render. The later call to
        ' PrepareForDisplayMode undoes it before the visual is used on screen again.
        formular.PrepareForPrint()

        'Die Seite in Bitmap rendern
        Dim rtb As New RenderTargetBitmap( _
              CInt(formular.PageSize.Width * PRINT_DPI / 96), _
              CInt(formular.PageSize.Height * PRINT_DPI / 96), _
              PRINT_DPI, PRINT_DPI, PixelFormats.Pbgra32)
        rtb.Render(vb)
        ' Freezing makes the bitmap immutable, so it can be used from other threads.
        rtb.Freeze()

        formular.PrepareForDisplayMode()
        vb.Padding = New Thickness(0)

        ' The padding was changed outside the normal layout pass, so the layout is refreshed to
        ' show the page without it again.
        vb.UpdateLayout()

        Return rtb
    End Function

    ''' <summary>
    ''' Scrolls to a page programmatically. The ScrollChanged handler is detached meanwhile, because
    ''' otherwise getPageInCenter could choose a different nearby page and overwrite the index that
    ''' was just set.
    ''' </summary>
    Private Sub scrollToPage(ByVal pageIdx As Integer)
        RemoveHandler PageScroller.ScrollChanged, AddressOf PageScroller_ScrollChanged

        If pageIdx = -1 Then
            ' Index -1 means there is no page, so the view returns to the top.
            PageScroller.ScrollToHome()
        Else
            Dim seite As FormularSeite = _Seiten(pageIdx)
            'Den sichtbar zu machenden Bereich oben und unten etwas vergrössern.
            Dim rect As New Rect(New Point(0, 0), seite.Page.RenderSize)
            ' The target rectangle extends 30 units above and below the page, so a strip of the
            ' gap stays visible around it.
            rect.Inflate(0, 30)
            seite.Page.BringIntoView(rect)
        End If

        ' The scroll request is carried out in the next layout pass, so run it before reattaching.
        PageScroller.UpdateLayout()

        AddHandler PageScroller.ScrollChanged, AddressOf PageScroller_ScrollChanged
    End Sub

    ''' <summary>
    ''' Returns the index of the page whose outer frame centre is nearest the viewport centre, or -1
    ''' without a page list. With a viewport of 800 x 600, the target is (400, 300). Frame centres
    ''' at (400, 100) and (400, 700) give squared distances of 40000 and 160000, so the first page
    ''' wins.
    ''' </summary>
    Private Function getPageInCenter() As Integer
        If _Seiten Is Nothing Then
            Return -1
        Else
            Dim minDistance As Double = Double.MaxValue
            Dim seitenIdx As Integer = -1
            Dim targetPoint As New Point(PageScroller.ViewportWidth / 2, _
                                        PageScroller.ViewportHeight / 2)
            For i As Integer = 0 To _Seiten.Count - 1
                Dim seite As FormularSeite = _Seiten(i)
                Dim seitenPoint As New Point(seite.ViewBorder.RenderSize.Width / 2, _
                                            seite.ViewBorder.RenderSize.Height / 2)
                ' The frame centre is converted into PageScroller coordinates, so scrolling and
                ' zoom are included in the comparison.
                Dim transformed As Point = seite.ViewBorder.TransformToAncestor(PageScroller).Transform(seitenPoint)

                Dim squaredDistance As Double = (targetPoint - transformed).LengthSquared
                ' Squared distances are enough for ranking. The strict comparison gives ties to
                ' the earlier page.
                If squaredDistance < minDistance Then
                    minDistance = squaredDistance
                    seitenIdx = i
                End If
            Next
            Return seitenIdx
        End If
    End Function

    Private Sub NotifyPropertyChanged(ByVal prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Writes the orientation into the Konfig of every group, selected or not, and then reloads and
    ''' rebuilds all pages.
    ''' </summary>
    Private Sub setAusrichtung(ByVal ausrichtung As Formulare.Ausrichtung)
        For Each gruppe As FormularGruppe In _FormularGruppen
            gruppe.Konfig.Ausrichtung = ausrichtung
        Next
        refreshFormulare()
    End Sub

    ''' <summary>
    ''' Findet heraus, ob die meisten Seiten im Hochformat oder im Querformat vorliegen
    ''' </summary>
    ''' <param name="lstSeiten"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getBevorzugteAusrichtung(ByVal lstSeiten As List(Of FormularSeite)) As Formulare.Ausrichtung
        ' Zähler für Hoch- und Querformat
        Dim iHoch As Integer = 0
        ' Each page counts towards its form's FormularGruppe.Ausrichtung. Values other than hoch
        ' and quer count towards neither side.
        Dim iQuer As Integer = 0
        Dim aktuell As Formulare.Ausrichtung

        For Each formSeite As FormularSeite In lstSeiten
            aktuell = formSeite.Formular.FormularGruppe.Ausrichtung
            If aktuell = Formulare.Ausrichtung.hoch Then
                iHoch += 1
            ElseIf aktuell = Formulare.Ausrichtung.quer Then
                iQuer += 1
            End If
        Next

        ' A tie, including an empty list, gives hoch. With 2 portrait and 3 landscape pages, the
        ' result is quer.
        Return CInt(IIf(iHoch >= iQuer, Formulare.Ausrichtung.hoch, Formulare.Ausrichtung.quer))
    End Function

    ''' <summary>
    ''' Like setAusrichtung, this writes into every group's Konfig and then rebuilds, so all groups
    ''' share the new format afterwards.
    ''' </summary>
    Private Sub setFormat(ByVal format As Formulare.Formate)
        For Each gruppe As FormularGruppe In _FormularGruppen
            gruppe.Konfig.Format = format
        Next
        refreshFormulare()
    End Sub

    'Funktion ermittelt das gemeinsame Zielformat der sichtbaren Formulare (Soll-Format nach den Konfigurationsdateien)
    Private Function getFormat() As Formulare.Formate
        ' Gib das Format der ersten Gruppe zurück. Falls die erste Gruppe nicht das selbe Format wie
        ' die restlichen Gruppen hat, wirf eine Exception.
        Dim firstFormat As Formulare.Formate = _FormularGruppen(0).Format
        ' The loop also compares the first group with itself. It throws on the first group whose
        ' Format differs, and an empty group list already fails on the index 0 access above.
        For Each gruppe As FormularGruppe In _FormularGruppen
            If firstFormat <> gruppe.Format Then
                Throw New Exception("Die Formulargruppen haben unterschiedliche Formate")
            End If
        Next
        Return firstFormat
    End Function

    ''' <summary>
    ''' A1 to A3 map to their ISO media sizes, and every other value falls back to ISO A4.
    ''' </summary>
    Public Shared Function ConvertToPageSize(ByVal format As Formulare.Formate) As Printing.PageMediaSize
        Select Case format
            Case Formulare.Formate.A1
                Return New Printing.PageMediaSize(Printing.PageMediaSizeName.ISOA1)
            Case Formulare.Formate.A2
                Return New Printing.PageMediaSize(Printing.PageMediaSizeName.ISOA2)
            Case Formulare.Formate.A3
                Return New Printing.PageMediaSize(Printing.PageMediaSizeName.ISOA3)
            Case Else
                Return New Printing.PageMediaSize(Printing.PageMediaSizeName.ISOA4)
        End Select
    End Function

    ''' <summary>
    ''' Only quer maps to landscape, and every other orientation value gives portrait.
    ''' </summary>
    Public Shared Function ConvertToPageOrientation(ByVal ausrichtung As Formulare.Ausrichtung) As Printing.PageOrientation
        If ausrichtung = Formulare.Ausrichtung.quer Then
            Return Printing.PageOrientation.Landscape
        Else
            Return Printing.PageOrientation.Portrait
        End If
    End Function

#Region "Drucken"
    ''' <summary>
    ''' Printing is available as soon as at least one page has been built.
    ''' </summary>
    Private Sub Print_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        If _Seiten IsNot Nothing AndAlso _Seiten.Count > 0 Then
            e.CanExecute = True
        Else
            e.CanExecute = False
        End If
    End Sub

    Private Sub Print_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        FocusManager.SetFocusedElement(Me, PanelPages)  ' Ist unbedingt nötig, weil sonst FocusManager nicht FocusVisualStyle benutzt.

        ' Seiten festlegen, die gedruckt werden sollen
        Dim lstSeiten As List(Of FormularSeite)
        ' The command parameter "page" limits printing to the current page. Any other parameter,
        ' or none, prints every page in _Seiten.
        If e.Parameter IsNot Nothing AndAlso e.Parameter.ToString.Equals("page") Then
            ' Nur aktuell sichtbare Seite drucken
            lstSeiten = New List(Of FormularSeite)
            lstSeiten.Add(AktuelleSeite)
        Else
            ' Alle Seiten drucken, die momentan geladen sind
            lstSeiten = _Seiten
        End If

        Dim pdlg As New PrintDialog()
        ' The print ticket is preset from the pages' majority orientation and the common group
        ' format before the dialog opens, so the user starts from those values.
        Dim DefaultOrientation As Formulare.Ausrichtung = getBevorzugteAusrichtung(lstSeiten)
        pdlg.PrintTicket.PageOrientation = ConvertToPageOrientation(DefaultOrientation)
        Dim DefaultFormat As Formulare.Formate = getFormat()
        pdlg.PrintTicket.PageMediaSize = ConvertToPageSize(DefaultFormat)

        Dim myPages As CustomPaginator
        ' ShowDialog returns a nullable Boolean, and only an explicit OK prints. On cancel, no
        ' transforms are changed.
        If pdlg.ShowDialog().Value Then
            ' The paginator lays every page out to the printable area the user chose, not to the
            ' nominal paper size.
            myPages = New CustomPaginator(lstSeiten, New Size(pdlg.PrintableAreaWidth, pdlg.PrintableAreaHeight))
            pdlg.PrintDocument(myPages, InstromKernel.Anwendung.ApplicationName & " - Formulardruck")

            'Die Rotation wäre den Formularen sonst im Weg. Also danach wieder zurücksetzen.
            For Each seite As FormularSeite In lstSeiten
                ' GetPage may have rotated the inner borders. An identity translation removes that
                ' rotation again.
                seite.PrintBorder.LayoutTransform = New TranslateTransform(0, 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Serves the given FormularSeite list as a fixed-count document. Every page is rotated as
    ''' needed to one common orientation and laid out to the printable size.
    ''' </summary>
    Private Class CustomPaginator : Inherits DocumentPaginator
        Private _pageSize As Size
        Private _Seiten As List(Of FormularSeite)

        ' Damit wird die Orientierung aller Seiten gleich gesetzt: Entweder hoch oder quer, je nach
        ' Seitenverhältnis des im Dialog gewählten Druckbereichs.
        Private _targetOrientation As Printing.PageOrientation

        Public Sub New(ByVal seiten As List(Of FormularSeite), ByVal pageSize As Size)
            _Seiten = seiten
            _pageSize = pageSize

            ' A printable area wider than it is high, or square, is treated as landscape.
            If _pageSize.Width < _pageSize.Height Then
                _targetOrientation = Printing.PageOrientation.Portrait
            Else
                _targetOrientation = Printing.PageOrientation.Landscape
            End If
        End Sub

        Public Overrides Function GetPage(ByVal pageNumber As Integer) As DocumentPage
            ' pageNumber is 0-based and indexes the list directly.
            Dim srcPage As FormularSeite = _Seiten.Item(pageNumber)
            Dim pageOrientation As Printing.PageOrientation = ConvertToPageOrientation(srcPage.Formular.FormularGruppe.Ausrichtung)

            If pageOrientation <> _targetOrientation Then
                'Orientierung anpassen
                If _targetOrientation = Printing.PageOrientation.Portrait AndAlso pageOrientation = Printing.PageOrientation.Landscape Then
                    ' A landscape form on portrait paper is turned by -90 degrees, and a portrait
                    ' form on landscape paper by +90 degrees. Matching orientations are left
                    ' unrotated.
                    srcPage.PrintBorder.LayoutTransform = New RotateTransform(-90.0)
                ElseIf _targetOrientation = Printing.PageOrientation.Landscape AndAlso pageOrientation = Printing.PageOrientation.Portrait Then
                    srcPage.PrintBorder.LayoutTransform = New RotateTransform(90.0)
                End If
            End If

            ' Measure and Arrange are called directly, because the border is being rendered for
            ' print outside the window's normal layout pass.
            srcPage.PrintBorder.Measure(_pageSize)
            srcPage.PrintBorder.Arrange(New Rect(_pageSize))
            Return New DocumentPage(srcPage.PrintBorder, _pageSize, New Rect(_pageSize), New Rect(_pageSize))
        End Function

        ''' <summary>
        ''' The list is fixed when the paginator is created, so the count is known from the start.
        ''' </summary>
        Public Overrides ReadOnly Property IsPageCountValid() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property PageCount() As Integer
            Get
                Return _Seiten.Count
            End Get
        End Property

        Public Overrides Property PageSize() As Size
            Get
                Return _pageSize
            End Get
            Set(ByVal value As Size)
                _pageSize = value
            End Set
        End Property

        ''' <summary>
        ''' There is no document source behind this paginator.
        ''' </summary>
        Public Overrides ReadOnly Property Source() As System.Windows.Documents.IDocumentPaginatorSource
            Get
                Return Nothing
            End Get
        End Property
    End Class
#End Region

    ''' <summary>
    ''' The window closes, and the groups passed to the constructor stay with the caller.
    ''' </summary>
    Private Sub Close_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Close()
    End Sub

#Region "Zoom"
    ''' <summary>
    ''' Enabled only on a loaded window with a current page, and only while a full step still fits.
    ''' At 4.95, the next step would give 5.05, which is above the maximum, so the command is
    ''' disabled.
    ''' </summary>
    Private Sub IncreaseZoom_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        'Kann geändert werden, wenn noch ein minimaler Schritt möglich ist.
        If Me.IsLoaded AndAlso AktuelleSeite IsNot Nothing AndAlso _zoom + ZOOM_STEP <= MAX_ZOOM Then
            e.CanExecute = True
        Else
            e.CanExecute = False
        End If
    End Sub

    Private Sub IncreaseZoom_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        'Der Zoom wird auf den Maximalwert begrenzt.
        _zoom = If(_zoom + ZOOM_STEP > MAX_ZOOM, MAX_ZOOM, _zoom + ZOOM_STEP)
        ' Repeated 0.1 steps accumulate binary rounding error, so the value is rounded before it
        ' is written to the debug output.
        Debug.Print("Zoom: " & System.Math.Round(_zoom, 2).ToString)
        RefreshScaleTransforms()
    End Sub

    ''' <summary>
    ''' The page check uses _Seiten here, not the current page as in IncreaseZoom_CanExecute.
    ''' </summary>
    Private Sub DecreaseZoom_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        'Kann geändert werden, wenn noch ein minimaler Schritt möglich ist.
        If _Seiten IsNot Nothing AndAlso _Seiten.Count > 0 AndAlso _zoom - ZOOM_STEP >= MIN_ZOOM Then
            e.CanExecute = True
        Else
            e.CanExecute = False
        End If
    End Sub

    ''' <summary>
    ''' The result is clamped to MIN_ZOOM, so this stays within range even when it is called
    ''' directly from the mouse wheel handler.
    ''' </summary>
    Private Sub DecreaseZoom_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        'Der Zoom wird auf den Minimalwert begrenzt.
        _zoom = If(_zoom - ZOOM_STEP < MIN_ZOOM, MIN_ZOOM, _zoom - ZOOM_STEP)
        Debug.Print("Zoom: " & System.Math.Round(_zoom, 2).ToString)
        RefreshScaleTransforms()
    End Sub
#End Region

    ''' <summary>
    ''' The configuration dialog needs at least one group.
    ''' </summary>
    Private Sub Properties_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = (_FormularGruppen IsNot Nothing AndAlso _FormularGruppen.Count > 0)
    End Sub

    ''' <summary>
    ''' Pages are rebuilt only when KonfigDialog returns True.
    ''' </summary>
    Private Sub Properties_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' Konfigurationsdialog für die Formulargruppe anzeigen
        If KonfigurationsListe.KonfigDialog(_FormularGruppen) Then
            ' Seiten anpassen
            refreshFormulare()
        End If
    End Sub

#Region "Navigation"
    ''' <summary>
    ''' The enable state is read through the clamping getter, so a stale index still gives a correct
    ''' result.
    ''' </summary>
    Private Sub FirstPage_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = (AktuelleSeiteIndex > 0)
    End Sub
    Private Sub FirstPage_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        AktuelleSeiteIndex = 0
    End Sub
    Private Sub PreviousPage_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = (AktuelleSeiteIndex > 0)
    End Sub
    Private Sub PreviousPage_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' The result is at least 0, because PreviousPage_CanExecute requires an index above 0.
        AktuelleSeiteIndex -= 1
    End Sub
    Private Sub NextPage_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        ' Both forward commands are enabled while a following page exists.
        e.CanExecute = (_Seiten IsNot Nothing AndAlso AktuelleSeiteIndex + 1 < _Seiten.Count)
    End Sub
    Private Sub NextPage_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        AktuelleSeiteIndex += 1
    End Sub
    Private Sub LastPage_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = (_Seiten IsNot Nothing AndAlso AktuelleSeiteIndex + 1 < _Seiten.Count)
    End Sub
    Private Sub LastPage_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' Jumps directly to the last index, and the setter scrolls there.
        AktuelleSeiteIndex = _Seiten.Count - 1
    End Sub
#End Region

#Region "Menütexte übersetzen und gewisse Menüeinträge voreinstellen usw."
    'Übersetzung nötig
    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        '#Menü Datei#
        'Hauptmenueintrag
        DateiMenuItem.Header = InstromKernel.Anwendung.Translate("Datei")
        'Dokumente drucken
        DruckenMenuItem.Header = InstromKernel.Anwendung.Translate("Drucken")
        ' The single-page print entry gets a translated header, and its shortcut text is cleared.
        DruckenSeiteMenuItem.Header = InstromKernel.Anwendung.Translate("Drucken (Aktuelle Seite)")
        DruckenSeiteMenuItem.InputGestureText = ""
        'Dialog abschliessen
        SchliessenMenuItem.Header = InstromKernel.Anwendung.Translate("Schließen")

        '#Menü Ansicht#
        'Hauptmenueintrag
        AnsichtMenuItem.Header = InstromKernel.Anwendung.Translate("Ansicht")
        'Fenstergrösse anpassen
        FenstergroesseMenuItem.Header = InstromKernel.Anwendung.Translate("Fenstergrösse")
        FensterbreiteMenuItem.Header = InstromKernel.Anwendung.Translate("Fensterbreite")
        FensterhoeheMenuItem.Header = InstromKernel.Anwendung.Translate("Fensterhöhe")
        'Vergrössern
        VergroessernMenuItem.Header = InstromKernel.Anwendung.Translate("Vergrössern")
        VerkleinernMenuItem.Header = InstromKernel.Anwendung.Translate("Verkleinern")
        'Format
        MenuFormatHoch.Header = InstromKernel.Anwendung.Translate("Hochformat (Alle Seiten)")
        MenuFormatQuer.Header = InstromKernel.Anwendung.Translate("Querformat (Alle Seiten)")

        ' The scroll tracking is attached only once the window is loaded. scrollToPage detaches it
        ' and attaches it again around programmatic scrolls.
        AddHandler PageScroller.ScrollChanged, AddressOf PageScroller_ScrollChanged

        ' On the first load no page exists yet, so this returns at once. refreshFormulare fits the
        ' zoom after it has built the pages.
        groesseAnpassen(enmAnpassung.Groesse)

        refreshFormulare()
    End Sub
#End Region

    ''' <summary>
    ''' Ctrl plus the mouse wheel zooms instead of scrolling. The event is marked handled, so the
    ''' ScrollViewer does not scroll as well.
    ''' </summary>
    Private Sub Window_PreviewMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles Me.PreviewMouseWheel
        ' The test compares for equality, so it applies only when Ctrl is the only modifier held.
        If Keyboard.Modifiers = ModifierKeys.Control Then
            e.Handled = True
            ' A positive delta zooms in, and zero or negative zooms out. The Executed handlers are
            ' called directly, without the CanExecute checks, and they clamp the zoom themselves.
            If Math.Sign(e.Delta) > 0 Then
                IncreaseZoom_Executed(Nothing, Nothing)
            Else
                DecreaseZoom_Executed(Nothing, Nothing)
            End If
        End If
    End Sub

#Region "Menüpunkt Ansicht"
    Private Sub MenuAnsicht_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles FensterhoeheMenuItem.Click, FensterbreiteMenuItem.Click, FenstergroesseMenuItem.Click
        ' The menu item's Tag is converted to the enmAnpassung value: 1 = Groesse, 2 = Breite, 3 =
        ' Hoehe.
        Dim anpassung As Integer = CInt(CType(sender, MenuItem).Tag)
        groesseAnpassen(anpassung)
        ' This applies the zoom again, including when groesseAnpassen returned early because no
        ' page was current.
        RefreshScaleTransforms()
    End Sub

    ''' <summary>
    ''' Tracks the page nearest the centre while the user scrolls. It writes the field directly, so
    ''' there is no scroll back; the form menu is rebuilt only when the page changes.
    ''' </summary>
    Private Sub PageScroller_ScrollChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.ScrollChangedEventArgs)
        ' A result of -1 occurs only without a page list, and then the index is left unchanged.
        Dim newIdx As Integer = getPageInCenter()
        If newIdx <> -1 Then
            ' The change is detected with the getter before the field is overwritten.
            Dim seiteGewechselt As Boolean = (newIdx <> AktuelleSeiteIndex)
            'Update _AktuelleSeiteIndex immediately, otherwise it will not be in sync with
            'AktuelleSeite, until all pending events etc. are processed. This is critical
            'when calling scrollToPage().
            _AktuelleSeiteIndex = newIdx

            ' Both notifications are raised on every scroll event, even when the page has not
            ' changed.
            NotifyPropertyChanged("AktuelleSeiteIndex")
            NotifyPropertyChanged("AktuelleSeiteNummer")

            If seiteGewechselt Then refreshFormularMenu()
        End If
    End Sub

#Region "Format allgemein"
    ''' <summary>
    ''' Every format entry applies its format to all groups and rebuilds the pages. updateSeiten
    ''' then checks the matching menu entry.
    ''' </summary>
    Private Sub MenuFormatA1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        setFormat(Formulare.Formate.A1)
    End Sub
    Private Sub MenuFormatA2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        setFormat(Formulare.Formate.A2)
    End Sub
    Private Sub MenuFormatA3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        setFormat(Formulare.Formate.A3)
    End Sub
    Private Sub MenuFormatA4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        setFormat(Formulare.Formate.A4)
    End Sub
    ''' <summary>
    ''' The orientation entries apply one orientation to all groups at once.
    ''' </summary>
    Private Sub MenuFormatHoch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        setAusrichtung(Formulare.Ausrichtung.hoch)
    End Sub
    Private Sub MenuFormatQuer_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        setAusrichtung(Formulare.Ausrichtung.quer)
    End Sub
#End Region

#End Region

#Region "Exportmenü"
    Private Sub TXTExportMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TXTExportMenuItem.Click
        TextExport()
    End Sub
    ''' <summary>
    ''' Writes the current form's TextExport_ZeilenListe to a text file chosen by the user. Nothing
    ''' happens if no page is current or the dialog is cancelled.
    ''' </summary>
    Private Sub TextExport()
        If AktuelleSeite Is Nothing Then Exit Sub
        Dim Formular As IFormular = AktuelleSeite.Formular

        Dim saveFileDialog1 As New Microsoft.Win32.SaveFileDialog()

        ' The dialog opens in the application's document folder and suggests the form's name with
        ' a .txt extension.
        saveFileDialog1.InitialDirectory = InstromKernel.Anwendung.Dokumentenpfad
        saveFileDialog1.Filter = InstromKernel.Anwendung.Translate("Textdatei") & " Unicode (UTF-8) |*.txt"
        saveFileDialog1.FileName = Formular.FormularName & ".txt"
        saveFileDialog1.OverwritePrompt = True
        ' ShowDialog returns a nullable Boolean, and anything other than True cancels the export.
        If Not saveFileDialog1.ShowDialog().Value Then Exit Sub

        ' Zeilen des Formulars holen
        Dim zeilen As List(Of String) = Formular.TextExport_ZeilenListe()

        ' Datei speichern
        Using SW As New IO.StreamWriter(saveFileDialog1.FileName, False)
            ' The StreamWriter was opened with append False, so an existing file is replaced,
            ' written in UTF-8 (StreamWriter's default) with one line per list entry.
            For Each zeile As String In zeilen
                SW.WriteLine(zeile)
            Next
            SW.Close()
        End Using
    End Sub
    
#End Region

End Class
