' Shows a selectivity list in a data grid, exports it as tab-separated text, and wraps itself in a
' FormularPage for output. The grid is bound once in the constructor to a collection the form owns
' and exposes as Ausgabeliste. Assigning FormularGruppe sets the column widths from the group's
' orientation and format. PageSize and the text export both read FormularGruppe, so the group must
' be assigned before either is used. Column captions are translated when the page loads.
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows
Imports System.Collections.ObjectModel
Imports Netzeditor
Imports InstromKernel


Partial Public Class SelektivitaetFormular
    Implements IFormular, IListenFormular
    ''' <summary>
    ''' Created once in the constructor and never replaced, so the grid binding and Ausgabeliste
    ''' always refer to the same instance.
    ''' </summary>
    Private _SchutzorganListe As ObservableCollection(Of GroupableEntry)

    Public ReadOnly Property Ausgabeliste As ObservableCollection(Of GroupableEntry) Implements IListenFormular.Ausgabeliste
        Get
            Return _SchutzorganListe
        End Get
    End Property

    Public ReadOnly Property HasEinspeiseinfo As Boolean Implements IListenFormular.HasEinspeiseinfo
        Get
            ' This form always reports that it has no feed-in information.
            Return False
        End Get
    End Property
#Region "IFormular"

    Private _FormularGruppe As FormularGruppe
    Public Property FormularGruppe As FormularGruppe Implements IFormular.FormularGruppe
        Get
            Return _FormularGruppe
        End Get
        Set(value As FormularGruppe)
            _FormularGruppe = value
            ' The factor is used only in the landscape branch; portrait uses fixed widths.
            Dim a4Faktor As Double = Formulare.A4FormatFaktorWidth(_FormularGruppe.Format, _FormularGruppe.Ausrichtung)
            ' Any other orientation value leaves the column widths as they were.
            Select Case _FormularGruppe.Ausrichtung
                Case Formulare.Ausrichtung.hoch
                    Me.colZweigAbgang.Width = New DataGridLength(130)
                    Me.colBMK.Width = New DataGridLength(80)
                    Me.colTyp.Width = New DataGridLength(125)
                    Me.colBezeichnung.Width = New DataGridLength(110)
                    Me.ColSelektiv.Width = New DataGridLength(55)
                    Me.ColBMK_zu.Width = New DataGridLength(80)
                    Me.ColIkMax.Width = New DataGridLength(45)
                    Me.ColIkMin.Width = New DataGridLength(45)

                Case Formulare.Ausrichtung.quer
                    ' Each landscape width is a base width times the factor, e.g. with a factor of
                    ' 1.5 this column becomes 260 * 1.5 = 390.
                    Me.colZweigAbgang.Width = New DataGridLength(260 * a4Faktor)
                    Me.colBMK.Width = New DataGridLength(80 * a4Faktor)
                    Me.colTyp.Width = New DataGridLength(200 * a4Faktor)
                    Me.colBezeichnung.Width = New DataGridLength(200 * a4Faktor)
                    Me.ColSelektiv.Width = New DataGridLength(80 * a4Faktor)
                    Me.ColBMK_zu.Width = New DataGridLength(80 * a4Faktor)
                    Me.ColIkMax.Width = New DataGridLength(60 * a4Faktor)
                    Me.ColIkMin.Width = New DataGridLength(60 * a4Faktor)
            End Select

        End Set
    End Property

    Private _formularName As String
    Public Property FormularName As String Implements IFormular.FormularName
        Get
            Return _formularName
        End Get
        Set(value As String)
            _formularName = value
        End Set
    End Property


    Public Sub PrepareForPrint() Implements IFormular.PrepareForPrint

    End Sub
    Public Sub PrepareForDisplayMode() Implements IFormular.PrepareForDisplayMode

    End Sub
    Public Function TextExport_CanExecute() As Boolean Implements IFormular.TextExport_CanExecute
        Return True
    End Function
    Public Function TextExport_ZeilenListe() As List(Of String) Implements IFormular.TextExport_ZeilenListe
        Dim listZeilen As List(Of String) = New List(Of String)

        ' The header row joins the eight column captions with tabs, in the same order as the data
        ' rows below. After Loaded has run, it carries the translated captions.
        listZeilen.Add(Me.colZweigAbgang.Header & vbTab & Me.colBMK.Header & vbTab & Me.colTyp.Header & vbTab & Me.colBezeichnung.Header & vbTab & Me.ColSelektiv.Header & vbTab & Me.ColBMK_zu.Header & vbTab & Me.ColIkMax.Header & vbTab & Me.ColIkMin.Header)

        ' Rows come from the group's input list, not from the grid's collection. Each element is
        ' cast to clsSelektivitaetListe, so an element of any other type raises an
        ' InvalidCastException.
        For Each element As clsListen.clsSelektivitaetListe In Me.FormularGruppe.EingangsListe
            listZeilen.Add(element.ZweigAbgang & vbTab & element.BMK & vbTab & element.Typ & vbTab & element.Bezeichnung & vbTab & element.Selektiv & vbTab & element.BMK_zu & vbTab & element.IkMax & vbTab & element.IkMin)
        Next
        Return listZeilen
    End Function

    Public ReadOnly Property PageSize As System.Windows.Size Implements IFormular.PageSize
        Get
            ' The page size comes from the group's format and orientation, so it changes whenever
            ' FormularGruppe is reassigned.
            Return Formulare.SeitenMasse(Me.FormularGruppe.Format, Me.FormularGruppe.Ausrichtung)
        End Get
    End Property
    Public Function CreatePage(Seite As Integer, SeitenGesamt As Integer, Projekt As Netzeditor.clsProjekt) As System.Windows.FrameworkElement Implements IFormular.CreatePage
        ' Each call builds a new page element that wraps this form together with its page number,
        ' total page count and project.
        Return New FormularPage(Me, Seite, SeitenGesamt, Projekt, False)
    End Function

#End Region
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _SchutzorganListe = New System.Collections.ObjectModel.ObservableCollection(Of GroupableEntry)()
        ' Bound here once, so adding entries to the collection later updates the grid without
        ' rebinding.
        GridDaten.ItemsSource = _SchutzorganListe

    End Sub

    Private Sub Page_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Captions are set on Loaded, not in the constructor. Note that the colTyp column is
        ' captioned "Bezeichnung" and the colBezeichnung column is captioned "Daten".
        Me.colZweigAbgang.Header = Anwendung.Translate("Zweig/Abgang")
        Me.colBMK.Header = Anwendung.Translate("BMK")
        Me.colTyp.Header = Anwendung.Translate("Bezeichnung")
        Me.colBezeichnung.Header = Anwendung.Translate("Daten")
        Me.ColSelektiv.Header = Anwendung.Translate("Selektiv")
        Me.ColBMK_zu.Header = Anwendung.Translate("zu")
        Me.ColIkMax.Header = Anwendung.Translate("Ikmax")
        Me.ColIkMin.Header = Anwendung.Translate("Ikmin")
    End Sub
End Class
