' Splits a circuit diagram's cell grid into print pages, one form per page-sized tile. The shared
' factory walks the grid row by row and builds one form per tile. Each constructor works out its
' own cell section by measuring a print-mode diagram control against its page's content area. The
' factory then moves the next tile's start cell past the last section. After all tiles exist, each
' form is given the total count, so their names gain a row/column suffix when there is more than
' one tile.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Animation
Imports Netzeditor
Imports InstromKernel

Public Class StromlaufplanFormular
    Implements IFormular

    Dim _FormularName As String
    Dim _FormularGruppe As FormularGruppe

    Dim _Verteilerplan As Verteilerplaene.Verteilerplan

    ''' <summary>
    ''' First grid cell shown by this tile; both must be set before createPlan runs, because
    ''' getSection reads them.
    ''' </summary>
    Dim _StartCellX As Integer = 1
    Dim _StartCellY As Integer = 1

    ''' <summary>
    ''' Cell section shown on this page, fixed once in the constructor.
    ''' </summary>
    Dim _Zellausschnitt As IntSize

    Dim _partRow, _partCol As Integer

    Dim _Page As SchaltplanFormularPage

    ''' <summary>
    ''' Stays 1 until the factory sets it to the total tile count.
    ''' </summary>
    Dim _Anzahl As Integer = 1  'Anzahl der Formulare

    Public ReadOnly Property partRow() As Integer
        'Reihenfolge des Haupt-Formulars
        Get
            Return _partRow
        End Get
    End Property

    Public ReadOnly Property partCol() As Integer
        'Reihenfolge des Haupt-Formulars
        Get
            Return _partCol
        End Get
    End Property

    Public Property Anzahl() As Integer
        Get
            Return _Anzahl
        End Get
        Set(ByVal value As Integer)
            _Anzahl = value
        End Set
    End Property

    Public Property FormularGruppe() As FormularGruppe Implements IFormular.FormularGruppe
        Get
            Return _FormularGruppe
        End Get
        Set(ByVal value As FormularGruppe)
            _FormularGruppe = value
        End Set
    End Property

    Public Property FormularName() As String Implements IFormular.FormularName
        Get
            ' Example: with 6 tiles, the tile in row 2, column 3 is named "<title> [2,3]".
            If Anzahl = 1 Then
                Return _FormularName
            Else
                'mit fortlaufender Nummer
                Return _FormularName & String.Format(" [{0},{1}]", partRow, partCol)
            End If
        End Get
        Set(ByVal value As String)
            _FormularName = value
        End Set
    End Property

    Public ReadOnly Property PageSize() As System.Windows.Size Implements IFormular.PageSize
        Get
            Return Formulare.SeitenMasse(FormularGruppe.Format, FormularGruppe.Ausrichtung)
        End Get
    End Property

    Public ReadOnly Property Zellausschnitt() As IntSize
        Get
            Return _Zellausschnitt
        End Get
    End Property

    Private Sub New(ByVal plan As Verteilerplaene.Verteilerplan, ByVal gruppe As FormularGruppe, ByVal titel As String, ByVal partRow As Integer, ByVal partCol As Integer, ByVal startCellX As Integer, ByVal startCellY As Integer)
        MyBase.New()

        Me.InitializeComponent()

        _Verteilerplan = plan
        _FormularGruppe = gruppe
        _FormularName = titel
        _StartCellX = startCellX
        _StartCellY = startCellY

        _partRow = partRow
        _partCol = partCol

        ' The page must exist before createPlan, because getSection reads its ContentSpace;
        ' InitializeComponent must run first because ViewBorder is used here.
        _Page = New SchaltplanFormularPage(Me)

        ViewBorder.Child = Me.createPlan

    End Sub

    Public Shared Function CreateStromlaufplanFormulare(ByVal plan As Verteilerplaene.Verteilerplan, ByVal gruppe As FormularGruppe) As List(Of IFormular)
        Dim result As New List(Of IFormular)

        ' The plan is updated before RasterSize is read, so the tiles cover its current grid.
        Dim slp As Verteilerplaene.Stromlaufplan = plan.SLP
        slp.UpdatePlan()

        'alle Zellen abdecken
        Dim startX As Integer = slp.RasterSize.XMin
        Dim startY As Integer = slp.RasterSize.YMin

        Dim nextStartY As Integer
        Dim partRow As Integer = 1
        Dim partCol As Integer = 1
        Dim titel As String = Anwendung.Translate("Stromlaufplan") & " - " & plan.Bezeichnung

        'Raster durchlaufen
        Do While (startY <= slp.RasterSize.YMax)
            partCol = 1

            Do While (startX <= slp.RasterSize.XMax)
                ' The constructor computes this tile's section, which decides where the next tile
                ' starts.
                Dim form As New StromlaufplanFormular(plan, gruppe, titel, partRow, partCol, startX, startY)
                result.Add(form)

                ' A section with no columns leaves XMax = startX - 1; stopping here prevents an
                ' endless loop.
                If (form.Zellausschnitt.XMax + 1 <= startX) Then
                    Exit Do
                End If

                ' Example: grid X 1..10 with 4 columns per page gives sections 1-4, 5-8 and 9-10.
                startX = form.Zellausschnitt.XMax + 1
                nextStartY = form.Zellausschnitt.YMax + 1
                partCol += 1
            Loop

            startX = slp.RasterSize.XMin
            ' Rows advance by the last tile's YMax; if that brings no progress, or no tile was
            ' built, the walk ends.
            If (nextStartY > startY) Then
                startY = nextStartY
            Else
                Exit Do
            End If

            partRow += 1
        Loop

        'Anzahl setzen
        For Each f As StromlaufplanFormular In result
            f.Anzahl = result.Count
        Next

        Return result
    End Function

    Public Sub PrepareForPrint() Implements IFormular.PrepareForPrint
    End Sub

    Public Sub PrepareForDisplayMode() Implements IFormular.PrepareForDisplayMode
    End Sub

    Public Function TextExport_CanExecute() As Boolean Implements IFormular.TextExport_CanExecute
        Return False
    End Function

    ''' <summary>
    ''' Text export is not supported; TextExport_CanExecute returns False, so this must not be
    ''' called.
    ''' </summary>
    Public Function TextExport_ZeilenListe() As List(Of String) Implements IFormular.TextExport_ZeilenListe
        Throw New InvalidOperationException
    End Function

    ''' <summary>
    ''' Each call reuses the single page instance and only replaces its page number, page total and
    ''' project.
    ''' </summary>
    Public Function CreatePage(ByVal Seite As Integer, ByVal SeitenGesamt As Integer, ByVal Projekt As clsProjekt) As System.Windows.FrameworkElement Implements IFormular.CreatePage
        _Page.SetContext(Seite, SeitenGesamt, Projekt)
        Return _Page
    End Function

    Private Function getSection(ByVal ctrl As Verteilerplaene.StromlaufplanCtrl) As IntSize
        Dim result As New IntSize()

        result.XMin = _StartCellX
        result.YMin = _StartCellY

        Dim columns, rows As Integer

        ' The control gives back how many whole cells fit the page content area minus the border
        ' margins.
        ctrl.GetMaxCells(New Size(_Page.ContentSpace.Width - Me.ViewBorder.Margin.Left - Me.ViewBorder.Margin.Right, _
                                          _Page.ContentSpace.Height - Me.ViewBorder.Margin.Top - Me.ViewBorder.Margin.Bottom), _
                                 columns, rows)

        ' Clamps to the grid size, so a large page never claims more cells than exist.
        columns = System.Math.Min(columns, _Verteilerplan.SLP.RasterWidth)
        rows = System.Math.Min(rows, _Verteilerplan.SLP.RasterHeight)

        ' Example: XMin 5 and 4 fitting columns give XMax 8; if the grid ends at 6, XMax is 6.
        result.XMax = System.Math.Min(_Verteilerplan.SLP.RasterSize.XMax, result.XMin + columns - 1)
        result.YMax = System.Math.Min(_Verteilerplan.SLP.RasterSize.YMax, result.YMin + rows - 1)

        Return result
    End Function

    Private Function createPlan() As System.Windows.FrameworkElement
        'Variablen
        Dim slp As Verteilerplaene.Stromlaufplan = _Verteilerplan.SLP

        Dim scale As Double = 1 / 2 'asumption: DIN A4

        Dim slpCtrl As New Verteilerplaene.StromlaufplanCtrl() With {.SLP = slp}
        'Print-Mode aktivieren 
        slpCtrl.SetPrintMode(True, scale * _FormularGruppe.ContentZoom)

        _Zellausschnitt = Me.getSection(slpCtrl)

        'Ausschnitt festlegen
        slpCtrl.SichtbareZellen = _Zellausschnitt

        'Align
        slpCtrl.HorizontalAlignment = HorizontalAlignment.Left
        slpCtrl.VerticalAlignment = Windows.VerticalAlignment.Top

        'Enabled=False 
        slpCtrl.IsEnabled = False

        Return slpCtrl
    End Function

    Private Sub Page_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    End Sub

End Class
