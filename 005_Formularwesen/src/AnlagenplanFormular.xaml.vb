' Splits a cell raster of the group's Anlagenplan into page-sized sections and renders each
' section as one printable page. CreateAnlagenplanFormulare walks the raster row by row and builds
' one instance per section. Each constructor works out its section from the page's content space
' and zoom, asks the plan's drawing code for the visuals in that section, and places them on
' myVisulContainerCanvas. Sections that yield no visuals are dropped. Every kept page then learns
' the total count, which decides whether its name carries a [row,col] suffix.
Option Strict On
Option Explicit On
Imports Netzeditor
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Documents
Imports InstromKernel.Anwendung
Imports System.Windows.Media

Partial Public Class AnlagenplanFormular
    Inherits System.Windows.Controls.Page
    Implements IFormular


    Private _FormularGruppe As FormularGruppe
    Private _Page As SchaltplanFormularPage
    ''' <summary>
    ''' Top-left cell of this page's section within the whole raster; getSection starts from here.
    ''' </summary>
    Private _StartCellX As Integer = 1
    Private _StartCellY As Integer = 1
    Private _FormularName As String
    Private _Zellausschnitt As IntSize  ' Mit diesem Raster wird das Formular gefüllt.
    ''' <summary>
    ''' 1-based page position in the tiling grid. Skipped empty pages still use up a number, so the
    ''' numbering can have gaps.
    ''' </summary>
    Private _partRow As Integer
    Private _partCol As Integer
    Private _GesamterRasterBereich As IntSize  '... das gesamte Raster von dem die Ausschnitte genommen werden.

    ''' <summary>
    ''' Base scale between raster drawing units and the page; Zoom multiplies it by the group's
    ''' ContentZoom.
    ''' </summary>
    Private Const defaultZoom As Double = 0.5

    Public ReadOnly Property partRow As Integer
        Get
            Return _partRow
        End Get
    End Property

    Public ReadOnly Property partCol As Integer
        Get
            Return _partCol
        End Get
    End Property

    ''' <summary>
    ''' Number of pages kept by CreateAnlagenplanFormulare; stays 1 for instances built any other
    ''' way.
    ''' </summary>
    Public Property Anzahl As Integer = 1

    Public Property FormularGruppe As FormularGruppe Implements IFormular.FormularGruppe
        Get
            Return _FormularGruppe
        End Get
        Set(ByVal value As FormularGruppe)
            _FormularGruppe = value
        End Set
    End Property

    Public ReadOnly Property Zoom() As Double
        Get
            Return (defaultZoom * Me.FormularGruppe.ContentZoom)
        End Get
    End Property


    Public Property FormularName As String Implements IFormular.FormularName
        Get
            ' The suffix only appears when the plan spans more than one kept page, e.g. "Plan"
            ' becomes "Plan [2,3]".
            If (Anzahl = 1) Then
                Return _FormularName
            Else
                Return _FormularName & String.Format(" [{0},{1}]", partRow, partCol)
            End If

        End Get
        Set(ByVal value As String)
            _FormularName = value
        End Set
    End Property

    Public ReadOnly Property PageSize As Size Implements IFormular.PageSize
        Get
            Return Formulare.SeitenMasse(Me.FormularGruppe.Format, Me.FormularGruppe.Ausrichtung)
        End Get
    End Property

    Public ReadOnly Property Zellausschnitt As IntSize
        Get
            Return _Zellausschnitt
        End Get
    End Property

    Public ReadOnly Property GesamterRasterBereich As IntSize

        Get
            Return _GesamterRasterBereich
        End Get

    End Property

    Public ReadOnly Property Visuals() As ObservableCollection(Of DrawingVisual)

        Get
            Return myVisulContainerCanvas.DrawingVisuals
        End Get

    End Property

    ''' <summary>
    ''' True when createPlan found no visuals in the section; CreateAnlagenplanFormulare drops such
    ''' pages.
    ''' </summary>
    Public ReadOnly Property IstLeer As Boolean
        Get
            Return (Me.Visuals.Count = 0)
        End Get
    End Property

    ''' <summary>
    ''' Fields are set before anything else because each later step reads them. _Page is built from
    ''' this instance, getSection needs _Page.ContentSpace and the start cell, and createPlan needs
    ''' the finished section.
    ''' </summary>
    Public Sub New(ByVal gruppe As FormularGruppe, ByVal GesamterRasterBereich As IntSize, ByVal titel As String, _
                   ByVal partRow As Integer, ByVal partCol As Integer, _
                   ByVal startCellX As Integer, ByVal startCellY As Integer)

        _FormularName = titel
        _StartCellX = startCellX
        _StartCellY = startCellY
        _GesamterRasterBereich = GesamterRasterBereich
        _FormularGruppe = gruppe
        _partRow = partRow
        _partCol = partCol

        InitializeComponent()

        _Page = New SchaltplanFormularPage(Me)


        _Zellausschnitt = getSection()

        ' The canvas gets the content size divided by Zoom, i.e. raster units, and Page_Loaded
        ' scales it back by Zoom. With Zoom 0.5, a 600-wide content space gives a 1200-wide
        ' canvas.
        myVisulContainerCanvas.SetSize(_Page.ContentSpace, Zoom)

        createPlan()

    End Sub

    ''' <summary>
    ''' Tiles curRaster left to right, then top to bottom. With XMin 1, XMax 25 and 10 cells per
    ''' page width, a row yields sections 1–10, 11–20 and 21–25, the last clamped to XMax by
    ''' getSection.
    ''' </summary>
    Public Shared Function CreateAnlagenplanFormulare(ByVal Titel As String, ByVal curRaster As IntSize, ByVal KonfigurationGruppe As FormularGruppe) As List(Of IFormular)

        Dim FormularListe As New List(Of IFormular)

        Dim x As Integer = curRaster.XMin
        Dim y As Integer = curRaster.YMin
        Dim ty As Integer
        Dim partRow As Integer = 1
        Dim partCol As Integer = 1

        While (y <= curRaster.YMax)

            partCol = 1

            While (x <= curRaster.XMax)

                Dim tempNewFormular As New AnlagenplanFormular(KonfigurationGruppe, curRaster, Titel, partRow, partCol, x, y)

                ' Empty sections still advance x and the part numbers, so page positions stay tied
                ' to raster positions.
                If (Not tempNewFormular.IstLeer) Then
                    FormularListe.Add(tempNewFormular)
                End If

                ' Stops the row when a section made no progress, e.g. when not even one cell fits
                ' on the page; without this the loop would never end.
                If (tempNewFormular.Zellausschnitt.XMax + 1 <= x) Then Exit While

                x = tempNewFormular.Zellausschnitt.XMax + 1
                ' The next row starts below the bottom edge of this row's last section.
                ty = tempNewFormular.Zellausschnitt.YMax + 1
                partCol = partCol + 1

            End While

            x = curRaster.XMin
            ' Ends the whole walk when the row did not move down, the vertical counterpart of the
            ' check above.
            If (ty <= y) Then Exit While
            y = ty
            partRow = partRow + 1

        End While

        'Anzahl für jede Seite hinzufügen
        For Each Item As AnlagenplanFormular In FormularListe

            ' The total is only known after the walk, so it is written back to every kept page
            ' here; a count above 1 switches on the [row,col] suffix in FormularName.
            Item.Anzahl = FormularListe.Count

        Next


        Return FormularListe

    End Function

    Public Sub PrepareForPrint() Implements IFormular.PrepareForPrint
    End Sub

    Public Sub PrepareForDisplayMode() Implements IFormular.PrepareForDisplayMode
    End Sub

    ''' <summary>
    ''' Text export is not offered for this form. TextExport_ZeilenListe throws, so callers have to
    ''' check this first.
    ''' </summary>
    Public Function TextExport_CanExecute() As Boolean Implements IFormular.TextExport_CanExecute
        Return False
    End Function


    Public Function TextExport_ZeilenListe() As List(Of String) Implements IFormular.TextExport_ZeilenListe
        Throw New System.InvalidOperationException()
    End Function

    ''' <summary>
    ''' Returns the same _Page on every call, only updating its page number, total and project.
    ''' </summary>
    Public Function CreatePage(ByVal Seite As Integer, ByVal SeitenGesamt As Integer, Projekt As clsProjekt) As FrameworkElement Implements IFormular.CreatePage

        _Page.SetContext(Seite, SeitenGesamt, Projekt)

        Return _Page

    End Function


    ''' <summary>
    ''' Counts the whole cells that fit: content size in raster units, minus a border on each side,
    ''' divided by the cell width ElementBreite100 and rounded down.
    ''' </summary>
    Private Sub GetMaxCells(ByRef outNumX As Integer, ByRef outNumY As Integer)

        Dim GesamtXMass As Double = _Page.ContentSpace.Width / Zoom
        Dim GesamtYMass As Double = _Page.ContentSpace.Height / Zoom

        outNumX = CInt(Math.Floor((GesamtXMass - 2 * PrintAnlagenplanBorder) / ElementBreite100))
        outNumY = CInt(Math.Floor((GesamtYMass - 2 * PrintAnlagenplanBorder) / ElementBreite100))

    End Sub

    Private Function getSection() As IntSize

        Dim tempNewSection As New IntSize


        tempNewSection.XMin = _StartCellX
        tempNewSection.YMin = _StartCellY

        Dim Plan As clsNetz = Me.FormularGruppe.Anlagenplan
        Dim Format As Druckbereich = CType(Me.FormularGruppe.Parameter, Druckbereich)

        Dim maxCellsX As Integer
        Dim maxCellsY As Integer

        GetMaxCells(maxCellsX, maxCellsY)
        ' Capped so a section never claims more cells than the raster has, even on a large page.
        maxCellsX = Math.Min(maxCellsX, Me.GesamterRasterBereich.Width)
        maxCellsY = Math.Min(maxCellsY, Me.GesamterRasterBereich.Height)

        ' Inclusive end: a start of 11 with 10 cells gives 20, and a raster ending at 15 clamps it
        ' to 15.
        tempNewSection.XMax = Math.Min(Me.GesamterRasterBereich.XMax, tempNewSection.XMin + maxCellsX - 1)
        tempNewSection.YMax = Math.Min(Me.GesamterRasterBereich.YMax, tempNewSection.YMin + maxCellsY - 1)

        Return tempNewSection

    End Function

    Private Function createPlan() As Boolean
        Dim VisualListe As New List(Of clsNetzZeichnen.clsNetzVisual)

        ' Fills VisualListe with the visuals of the cells in _Zellausschnitt, each with its X,Y
        ' offset.
        Me.FormularGruppe.Anlagenplan.NetzZeichnen.PrintVisuals_Listen(VisualListe, _Zellausschnitt)

        For Each gVisual As clsNetzZeichnen.clsNetzVisual In VisualListe

            ' Position is set as a transform. Adding to Visuals attaches the visual to the canvas
            ' through its CollectionChanged handler.
            gVisual.Visual.Transform = New System.Windows.Media.TranslateTransform(gVisual.X, gVisual.Y)
            Me.Visuals.Add(gVisual.Visual)

        Next

    End Function

    ''' <summary>
    ''' A LayoutTransform also scales the canvas's layout size, which undoes the division done in
    ''' SetSize.
    ''' </summary>
    Private Sub FitContentToFormular()

        Dim Zoom As Double = Me.Zoom

        'Multiply VisualContainerCanvas by zoom factor.
        myVisulContainerCanvas.LayoutTransform = New ScaleTransform(Zoom, Zoom)

    End Sub

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        FitContentToFormular()
    End Sub


End Class
