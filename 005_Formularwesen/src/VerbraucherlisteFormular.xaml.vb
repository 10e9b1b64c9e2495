' Shows a consumer list as a printable form page in a data grid, bound directly to the ungrouped
' Ausgabeliste collection, and exports it as tab-separated text. Setting FormularGruppe sets seven
' column widths for the page orientation, and PageSize depends on the same group. Text export
' reads FormularGruppe.EingangsListe as clsListen.clsVerbraucherListe rows and writes all seven
' columns, including those hidden on portrait pages.
Imports System
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Netzeditor
Imports Verteilerplaene
Imports System.Windows.Media.Effects
Imports System.Windows.Controls
Imports System.Windows


Public Partial Class VerbraucherlisteFormular
    Inherits Page
    Implements IFormular
    Implements IListenFormular

    Private _verbraucherliste As ObservableCollection(Of GroupableEntry)
    ReadOnly Property Ausgabeliste() As ObservableCollection(Of GroupableEntry) Implements IListenFormular.Ausgabeliste
        Get
            Return _verbraucherliste
        End Get
    End Property
    ReadOnly Property HasEinspeiseinfo As Boolean Implements IListenFormular.HasEinspeiseinfo
        Get
            Return False
        End Get
    End Property

    Private _FormularGruppe As FormularGruppe
    Property FormularGruppe() As FormularGruppe Implements IFormular.FormularGruppe
        Get
            Return _FormularGruppe
        End Get
        Set(value As FormularGruppe)
            _FormularGruppe = value

            ' fakt scales every base width; with fakt 1 portrait totals 320+50+50+110+130 = 660
            ' and landscape 230+390+80+50+50+110+110 = 1020.
            Dim fakt = Formulare.A4FormatFaktorWidth(_FormularGruppe.Format, _FormularGruppe.Ausrichtung)

            Select Case _FormularGruppe.Ausrichtung
                Case Formulare.Ausrichtung.hoch
                    ' Multiplying by zero gives width 0, which hides Knoten and BMK on portrait
                    ' pages, while Fehlerstatus gets 130 instead of 110.
                    Me.colKnoten.Width = 0 * fakt
                    Me.colBezeichnung.Width = 320 * fakt
                    Me.colBMK.Width = 0 * fakt
                    Me.ColAnzahl.Width = 50 * fakt
                    Me.ColEin.Width = 50 * fakt
                    Me.ColParameter.Width = 110 * fakt
                    Me.ColFehlerstatus.Width = 130 * fakt
                Case Formulare.Ausrichtung.quer
                    Me.colKnoten.Width = 230 * fakt
                    Me.colBezeichnung.Width = 390 * fakt
                    Me.colBMK.Width = 80 * fakt
                    Me.ColAnzahl.Width = 50 * fakt
                    Me.ColEin.Width = 50 * fakt
                    Me.ColParameter.Width = 110 * fakt
                    Me.ColFehlerstatus.Width = 110 * fakt
            End Select
        End Set
    End Property

    Private _formularName As String
    Property FormularName() As String Implements IFormular.FormularName
        Get
            Return _formularName
        End Get
        Set(value As String)
            _formularName = value
        End Set
    End Property

    ''' <summary>
    ''' Empty, so unlike StuecklisteFormular the grid's selection and layout are left as they are
    ''' before printing or display.
    ''' </summary>
    Sub PrepareForPrint() Implements IFormular.PrepareForPrint
    End Sub

    Sub PrepareForDisplayMode() Implements IFormular.PrepareForDisplayMode
    End Sub

    Function TextExport_CanExecute() As Boolean Implements IFormular.TextExport_CanExecute
        Return True
    End Function

    Function TextExport_ZeilenListe() As List(Of String) Implements IFormular.TextExport_ZeilenListe
        Dim output As New List(Of String)
        ' The header row uses the current column headers, so the export matches the grid's
        ' language once Page_Loaded has run.
        output.Add(colKnoten.Header & vbTab & colBezeichnung.Header & vbTab & colBMK.Header & vbTab &
                   ColAnzahl.Header & vbTab & ColEin.Header & vbTab & ColParameter.Header &
                   vbTab & ColFehlerstatus.Header)

        ' Each item must be a clsListen.clsVerbraucherListe or the cast throws; rows follow
        ' EingangsListe order, one line per item.
        For Each obj As clsListen.clsVerbraucherListe In Me.FormularGruppe.EingangsListe
            output.Add(obj.Col_Knoten & vbTab & obj.Col_Bezeichnung & vbTab & obj.Col_BMK & vbTab &
                       obj.Col_Anzahl & vbTab & obj.Col_Ein & vbTab & obj.Col_Parameter &
                       vbTab & obj.Col_Fehlerstatus)
        Next

        Return output
    End Function

    ReadOnly Property PageSize() As System.Windows.Size Implements IFormular.PageSize
        Get
            ' Throws if FormularGruppe has not been set, because Format is read from it.
            Return Formulare.SeitenMasse(Me.FormularGruppe.Format, Me.FormularGruppe.Ausrichtung)
        End Get
    End Property

    Function CreatePage(Seite As Integer, SeitenGesamt As Integer, Projekt As clsProjekt) As System.Windows.FrameworkElement Implements IFormular.CreatePage
        Return New FormularPage(Me, Seite, SeitenGesamt, Projekt, False)
    End Function

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        Me._verbraucherliste = New ObservableCollection(Of GroupableEntry)

        ' The grid is bound to the collection itself, so entries show in insertion order with no
        ' grouping.
        Me.GridDaten.ItemsSource = Me._verbraucherliste
    End Sub

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Knoten column header joins two translated words with a slash.
        colKnoten.Header = InstromKernel.Anwendung.Translate("Knoten") & "/" & InstromKernel.Anwendung.Translate("Zweig")
        colBMK.Header = InstromKernel.Anwendung.Translate("BMK")
        colBezeichnung.Header = InstromKernel.Anwendung.Translate("Bezeichnung")
        ColAnzahl.Header = InstromKernel.Anwendung.Translate("Anzahl")
        ColEin.Header = InstromKernel.Anwendung.Translate("Ein")
        ColParameter.Header = InstromKernel.Anwendung.Translate("Parameter")
        ColFehlerstatus.Header = InstromKernel.Anwendung.Translate("Fehlerstatus")
    End Sub
End Class
