' Shows a cable list for one form group in a WPF data grid, sizes the grid's columns to the
' group's paper format and orientation, and builds tab-separated text for export. The constructor
' binds the grid to an observable collection, and the output list hands out that same collection,
' so entries added to it appear in the grid. Assigning FormularGruppe resizes the columns and must
' happen before PageSize or the text export is used, because both read the group. Column headers
' are filled in when the page loads. CreatePage wraps this form in a FormularPage.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

''' <summary>
''' Formular zur Dokumentation von Spannungfall und Stromtragfähigkeit
''' </summary>
Partial Public Class LeitungslisteFormular
    Implements Formularwesen.IFormular, Formularwesen.IListenFormular

    ''' <summary>
    ''' Backing store for Ausgabeliste and the grid's ItemsSource; it is created once in the
    ''' constructor and never replaced, so the binding stays valid.
    ''' </summary>
    Private _leitungenliste As Collections.ObjectModel.ObservableCollection(Of Netzeditor.GroupableEntry)

    Public ReadOnly Property Ausgabeliste() As Collections.ObjectModel.ObservableCollection(Of Netzeditor.GroupableEntry) Implements Formularwesen.IListenFormular.Ausgabeliste
        Get
            Return Me._leitungenliste
        End Get
    End Property

    Public ReadOnly Property HasEinspeiseinfo() As Boolean Implements Formularwesen.IListenFormular.HasEinspeiseinfo
        Get
            ' Always False: this list form offers no feed-in information to consumers of the list
            ' interface.
            Return False
        End Get
    End Property

    Private _FormularGruppe As FormularGruppe
    Public Property FormularGruppe() As FormularGruppe Implements IFormular.FormularGruppe
        Get
            Return Me._FormularGruppe
        End Get
        Set(ByVal value As FormularGruppe)
            Me._FormularGruppe = value
            ' The field is stored before this line, so assigning Nothing throws here with the
            ' field already changed. fakw is the width factor relative to A4 for this format and
            ' orientation, and each width below is a base value times fakw; with fakw = 1.5,
            ' colLeitung in portrait becomes 150.
            Dim fakw As Double = Formulare.A4FormatFaktorWidth(_FormularGruppe.Format, _FormularGruppe.Ausrichtung)

            With Me
                ' Only hoch and quer are handled; any other orientation leaves the column widths
                ' unchanged.
                Select Case _FormularGruppe.Ausrichtung
                    Case Formulare.Ausrichtung.hoch
                        ' In portrait the node/branch and BMK columns get width 0, which hides
                        ' them while keeping them in the grid; the other base widths add up to
                        ' 672.
                        .colKnoten.Width = New DataGridLength(0 * fakw)
                        .colLeitung.Width = New DataGridLength(100 * fakw)
                        .colLaenge.Width = New DataGridLength(43 * fakw)
                        .colSchutzeinrichtungen.Width = New DataGridLength(160 * fakw)
                        .ColBMK.Width = New DataGridLength(0 * fakw)
                        .ColT.Width = New DataGridLength(30 * fakw)
                        .ColVerlegeart.Width = New DataGridLength(30 * fakw)
                        .ColAnzahl.Width = New DataGridLength(30 * fakw)
                        .ColAnzahlStromkreise.Width = New DataGridLength(33 * fakw)
                        .ColIz.Width = New DataGridLength(39 * fakw)
                        .ColU.Width = New DataGridLength(62 * fakw)
                        .ColIs.Width = New DataGridLength(39 * fakw)
                        .ColFehlerstatus.Width = New DataGridLength(106 * fakw)

                    Case Formulare.Ausrichtung.quer
                        ' Landscape shows all thirteen columns, with base widths adding up to 1007
                        ' before scaling.
                        .colKnoten.Width = New DataGridLength(210 * fakw)
                        .colLeitung.Width = New DataGridLength(110 * fakw)
                        .colLaenge.Width = New DataGridLength(45 * fakw)
                        .colSchutzeinrichtungen.Width = New DataGridLength(170 * fakw)
                        .ColBMK.Width = New DataGridLength(80 * fakw)
                        .ColT.Width = New DataGridLength(30 * fakw)
                        .ColVerlegeart.Width = New DataGridLength(30 * fakw)
                        .ColAnzahl.Width = New DataGridLength(30 * fakw)
                        .ColAnzahlStromkreise.Width = New DataGridLength(37 * fakw)
                        .ColIz.Width = New DataGridLength(43 * fakw)
                        .ColU.Width = New DataGridLength(73 * fakw)
                        .ColIs.Width = New DataGridLength(43 * fakw)
                        .ColFehlerstatus.Width = New DataGridLength(106 * fakw)
                End Select
            End With
        End Set
    End Property


    Private _formularName As String
    Public Property FormularName() As String Implements IFormular.FormularName
        Get
            Return Me._formularName
        End Get
        Set(ByVal value As String)
            Me._formularName = value
        End Set
    End Property

    ''' <summary>
    ''' Both mode hooks are empty, so this form changes nothing when it switches between print and
    ''' on-screen display.
    ''' </summary>
    Public Sub PrepareForPrint() Implements IFormular.PrepareForPrint
    End Sub

    Public Sub PrepareForDisplayMode() Implements IFormular.PrepareForDisplayMode
    End Sub

    Public Function TextExport_CanExecute() As Boolean Implements IFormular.TextExport_CanExecute
        ' Text export is offered unconditionally.
        Return True
    End Function

    Public Function TextExport_ZeilenListe() As List(Of String) Implements Formularwesen.IFormular.TextExport_ZeilenListe

        Dim result As New List(Of String)
        ' Header row: the thirteen column headers joined by tabs. Columns hidden in portrait are
        ' still included, so the export always has the same thirteen fields.
        result.Add(CStr(Me.colKnoten.Header & vbTab & Me.colLeitung.Header & vbTab &
                   Me.colLaenge.Header & vbTab & Me.colSchutzeinrichtungen.Header & vbTab &
                   Me.ColBMK.Header & vbTab & Me.ColT.Header & vbTab &
                   Me.ColVerlegeart.Header & vbTab & Me.ColAnzahl.Header & vbTab &
                   Me.ColAnzahlStromkreise.Header & vbTab & Me.ColIz.Header & vbTab &
                   Me.ColU.Header & vbTab & Me.ColIs.Header & vbTab &
                   Me.ColFehlerstatus.Header))
        ' Data rows come from the group's EingangsListe, not from the grid's collection. The typed
        ' loop variable casts each item to clsLeitungenliste, so an item of another type throws
        ' InvalidCastException.
        For Each entry As Netzeditor.clsListen.clsLeitungenliste In Me.FormularGruppe.EingangsListe
            ' Values are written in the same order as the headers, one tab between fields, so each
            ' row lines up with the header row.
            result.Add(entry.Col_Knoten & vbTab & entry.Col_Leitung & vbTab &
                       entry.Col_Laenge & vbTab & entry.Col_Schutzeinrichtungen & vbTab &
                       entry.Col_BMK & vbTab & entry.Col_T & vbTab &
                       entry.Col_Verlegeart & vbTab & entry.Col_Anzahl & vbTab &
                       entry.Col_AnzahlStromkreise & vbTab & entry.Col_Iz & vbTab &
                       entry.Col_U & vbTab & entry.Col_Is & vbTab &
                       entry.Col_Fehlerstatus)
        Next

        Return result
    End Function

    Public ReadOnly Property PageSize() As System.Windows.Size Implements IFormular.PageSize
        Get
            ' Depends on FormularGruppe being set, like the column sizing.
            Return Formulare.SeitenMasse(Me.FormularGruppe.Format, Me.FormularGruppe.Ausrichtung)
        End Get
    End Property

    ''' <summary>
    ''' erzeugt eine FormularPage, die das Layout der Seite des Formulars enthält, Kopfzeile und Rumpf
    ''' </summary>
    ''' <param name="Seite">fortlaufende Nummer der Seite innerhalb der Formulargruppe</param>
    ''' <param name="SeitenGesamt">Anzahl der Seiten in der Formulargruppe</param>
    ''' <param name="Projekt">Projekt, für das drucken bzw. ausgegeben werden soll</param>
    ''' <returns>Seite des Formulars, enthält das Seitenlayout und ist Basis für das Verteilen des Seiteninhalts auf die einzelnen Zeilen</returns>
    ''' <remarks>Zur Ausgabe der Vorschau und für Druck gibt es jeweils ein Set von FormularPage, die unterschiedliche Instanzen sind.</remarks>
    Public Function CreatePage(ByVal Seite As Integer, ByVal SeitenGesamt As Integer, ByVal Projekt As Netzeditor.clsProjekt) As FrameworkElement Implements IFormular.CreatePage
        Return New FormularPage(Me, Seite, SeitenGesamt, Projekt, False)
    End Function

    Public Sub New()
        InitializeComponent()
        ' Created after InitializeComponent because GridDaten exists only after that call; binding
        ' the collection makes later additions appear without rebinding.
        Me._leitungenliste = New Collections.ObjectModel.ObservableCollection(Of Netzeditor.GroupableEntry)
        Me.GridDaten.ItemsSource = Me._leitungenliste
    End Sub

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Headers are set on Loaded and mostly pass through the application's translation; the
        ' first header joins two translated words with a slash.
        Me.colKnoten.Header = InstromKernel.Anwendung.Translate("Knoten") + "/" + InstromKernel.Anwendung.Translate("Zweig")
        Me.colLeitung.Header = InstromKernel.Anwendung.Translate("Leitung")
        Me.colLaenge.Header = InstromKernel.Anwendung.Translate("Länge")
        Me.colSchutzeinrichtungen.Header = InstromKernel.Anwendung.Translate("Schutzeinrichtungen")
        Me.ColVerlegeart.Header = InstromKernel.Anwendung.Translate("VA")
        Me.ColBMK.Header = InstromKernel.Anwendung.Translate("BMK")
        Me.ColT.Header = InstromKernel.Anwendung.Translate("T")
        Me.ColAnzahl.Header = InstromKernel.Anwendung.Translate("Anz.")
        Me.ColAnzahlStromkreise.Header = InstromKernel.Anwendung.Translate("Häuf.")

        ' These three headers are fixed symbols and are not translated.
        Me.ColIz.Header = "Iz"
        Me.ColU.Header = "u(%) kum."
        Me.ColIs.Header = "Is"
        Me.ColFehlerstatus.Header = InstromKernel.Anwendung.Translate("Fehlerstatus")
    End Sub

End Class
