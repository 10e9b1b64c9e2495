Option Strict Off
Option Explicit On
Imports Netzeditor
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports InstromKernel.Anwendung

''' <summary>
''' Listenformular der Prüfergebnisse je Knoten (clsListen.clsEintragPruefung), gebaut wie
''' BerechnungenFormular: gruppiert nach Knoten, mit Einspeiseinfo im Seitenkopf.
''' </summary>
Partial Public Class PruefungenFormular
    Inherits System.Windows.Controls.Page
    Implements IFormular, IListenFormular

    Private _pruefungenliste As ObservableCollection(Of GroupableEntry)
    Private _FormularGruppe As FormularGruppe
    ''' <summary>
    ''' Holds the rows the grid shows; it is exposed as Ausgabeliste and reaches GridDaten only
    ''' through the grouped view built in the constructor.
    ''' </summary>
    Private _formularName As String

    ''' <summary>
    ''' Set once in the constructor. Its View groups the rows by their Gruppe property, so entries
    ''' with equal Gruppe values are shown under one group heading.
    ''' </summary>
    Private ReadOnly _pruefungenGroupedViewSource As CollectionViewSource

    Public ReadOnly Property Ausgabeliste As ObservableCollection(Of GroupableEntry) Implements IListenFormular.Ausgabeliste
        Get
            Return _pruefungenliste
        End Get
    End Property

    Public ReadOnly Property HasEinspeiseinfo As Boolean Implements IListenFormular.HasEinspeiseinfo
        Get
            Return True
        End Get
    End Property

    Public Property FormularGruppe As FormularGruppe Implements IFormular.FormularGruppe
        Get
            Return _FormularGruppe
        End Get
        Set(ByVal value As FormularGruppe)
            ' The value is stored first because the width factor below reads format and
            ' orientation from it; assigning Nothing throws at that read.
            _FormularGruppe = value

            ' Column widths are base units times this factor. In portrait the bases add up to 666
            ' (15+80+80+85+85+80+80+161), and in landscape to 1015. Any other orientation value
            ' leaves the widths unchanged.
            Dim FormatFaktor As Double = Formulare.A4FormatFaktorWidth(_FormularGruppe.Format, _FormularGruppe.Ausrichtung)

            Select Case _FormularGruppe.Ausrichtung
                Case Formulare.Ausrichtung.hoch
                    ColName.Width = 15 * FormatFaktor
                    Col_DeltaU.Width = 80 * FormatFaktor
                    Col_Is.Width = 80 * FormatFaktor
                    Col_IkMin.Width = 85 * FormatFaktor
                    Col_IkMax.Width = 85 * FormatFaktor
                    Col_IaMax.Width = 80 * FormatFaktor
                    Col_Abschaltzeit.Width = 80 * FormatFaktor
                    Col_Fehlerstatus.Width = 161 * FormatFaktor

                Case Formulare.Ausrichtung.quer
                    ColName.Width = 265 * FormatFaktor
                    Col_DeltaU.Width = 90 * FormatFaktor
                    Col_Is.Width = 90 * FormatFaktor
                    Col_IkMin.Width = 95 * FormatFaktor
                    Col_IkMax.Width = 95 * FormatFaktor
                    Col_IaMax.Width = 90 * FormatFaktor
                    Col_Abschaltzeit.Width = 90 * FormatFaktor
                    Col_Fehlerstatus.Width = 200 * FormatFaktor
            End Select
        End Set
    End Property

    Public Property FormularName As String Implements IFormular.FormularName
        Get
            Return _formularName
        End Get
        Set(ByVal value As String)
            _formularName = value
        End Set
    End Property

    Public Sub PrepareForPrint() Implements IFormular.PrepareForPrint
    End Sub

    Public Sub PrepareForDisplayMode() Implements IFormular.PrepareForDisplayMode
    End Sub

    Public ReadOnly Property PageSize() As System.Windows.Size Implements IFormular.PageSize
        Get
            ' Reads FormularGruppe, so the group must be assigned before the page size is
            ' requested.
            Return Formulare.SeitenMasse(Me.FormularGruppe.Format, Me.FormularGruppe.Ausrichtung)
        End Get
    End Property

    Public Function TextExport_CanExecute() As Boolean Implements IFormular.TextExport_CanExecute
        Return True
    End Function

    ''' <summary>
    ''' Tabulatorgetrennt: Kopfzeile, dann eine Zeile je Eintrag der ganzen Liste (EingangsListe).
    ''' </summary>
    Public Function TextExport_ZeilenListe() As List(Of String) Implements IFormular.TextExport_ZeilenListe
        ' The function name serves as the result variable. The first header cell is fixed text,
        ' and the rest come from the column headers, so they are translated only after Page_Loaded
        ' has run.
        TextExport_ZeilenListe = New List(Of String)
        TextExport_ZeilenListe.Add("Ort/Anlage" & vbTab & Col_DeltaU.Header & vbTab & Col_Is.Header & vbTab & Col_IkMin.Header & vbTab & Col_IkMax.Header & vbTab & Col_IaMax.Header & vbTab & Col_Abschaltzeit.Header & vbTab & Col_Fehlerstatus.Header)
        ' Exports FormularGruppe.EingangsListe rather than the grouped rows. With Option Strict
        ' Off, each item is cast at run time, so an entry of another type throws
        ' InvalidCastException.
        For Each gEntry As clsListen.clsEintragPruefung In Me.FormularGruppe.EingangsListe
            TextExport_ZeilenListe.Add(gEntry.Col0_Ebene_Knoten & vbTab & gEntry.Col1_DeltaU & vbTab & gEntry.Col2_Is & vbTab & gEntry.Col3_Ik_min & vbTab & gEntry.Col3_Ik_max & vbTab & gEntry.Col3_Ia_max & vbTab & gEntry.Col4_Abschaltzeit & vbTab & gEntry.Col_Fehlerstatus)
        Next
    End Function

    Public Function CreatePage(ByVal Seite As Integer, ByVal SeitenGesamt As Integer, Projekt As clsProjekt) As FrameworkElement Implements IFormular.CreatePage
        ' Each call builds a new FormularPage around this form, for the given page number and
        ' total page count.
        Return New FormularPage(Me, Seite, SeitenGesamt, Projekt, True)
    End Function

    Public Sub New()
        InitializeComponent()

        _pruefungenliste = New ObservableCollection(Of GroupableEntry)()

        _pruefungenGroupedViewSource = New CollectionViewSource()
        _pruefungenGroupedViewSource.Source = _pruefungenliste
        _pruefungenGroupedViewSource.GroupDescriptions.Add(New PropertyGroupDescription("Gruppe"))
        Me.GridDaten.ItemsSource = _pruefungenGroupedViewSource.View
    End Sub

    ''' <summary>
    ''' Headers are set on every Loaded event. The language-dependent headers are translated, Is, Ik
    ''' and Ia stay as fixed symbols, and the name column has no header.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.ColName.Header = ""
        Me.Col_DeltaU.Header = Translate("Spannungsfall")
        Me.Col_Is.Header = "Is"
        Me.Col_IkMin.Header = "Ik min"
        Me.Col_IkMax.Header = "Ik max"
        Me.Col_IaMax.Header = "Ia"
        Me.Col_Abschaltzeit.Header = Translate("Abschaltzeit")
        Me.Col_Fehlerstatus.Header = Translate("Fehlerstatus")
    End Sub

End Class
