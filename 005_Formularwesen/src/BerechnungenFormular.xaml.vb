' Shows calculation results per location as a grouped table and exports them as tab-separated
' text. The constructor wraps an observable list in a CollectionViewSource grouped by each entry's
' Gruppe property and binds the grid to that view. Entries added to Ausgabeliste therefore appear
' grouped without further wiring. Setting FormularGruppe sizes the columns for the page format and
' orientation, and Page_Loaded fills in the translated headers. The text export reads the group's
' EingangsListe, not the displayed list.
Option Strict Off
Option Explicit On
Imports Netzeditor
Imports System
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Documents
Imports InstromKernel.Anwendung
Imports System.ComponentModel
Imports System.Windows.Data

Partial Public Class BerechnungenFormular
    Inherits System.Windows.Controls.Page
    Implements IFormular, IListenFormular


    ''' <summary>
    ''' Backing list for the grid; callers fill it through Ausgabeliste.
    ''' </summary>
    Private _berechnungenliste As ObservableCollection(Of GroupableEntry)
    Private _FormularGruppe As FormularGruppe
    Private _formularName As String

    ''' <summary>
    ''' Created once in the constructor; its View is both the grid's ItemsSource and
    ''' BerechnungenGroupedView.
    ''' </summary>
    Private ReadOnly _berechnungenGroupedViewSource As CollectionViewSource

    Public ReadOnly Property Ausgabeliste As ObservableCollection(Of GroupableEntry) Implements IListenFormular.Ausgabeliste
        Get
            Return _berechnungenliste
        End Get
    End Property

    ''' <summary>
    ''' Always True for this form.
    ''' </summary>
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
            _FormularGruppe = value

            ' Column widths are base values scaled by the format's width factor; with a factor of
            ' 1.5, the portrait U column is 217.5 wide. The setter touches the XAML columns, so it
            ' must run after InitializeComponent. Orientations other than hoch and quer leave the
            ' widths unchanged.
            Dim FormatFaktor As Double = Formulare.A4FormatFaktorWidth(_FormularGruppe.Format, _FormularGruppe.Ausrichtung)

            Select Case _FormularGruppe.Ausrichtung
                Case Formulare.Ausrichtung.hoch
                    ColName.Width = 15 * FormatFaktor
                    Col_U.Width = 145 * FormatFaktor
                    Col_I.Width = 145 * FormatFaktor
                    Col_DeltaU.Width = 145 * FormatFaktor
                    Col_P.Width = 72 * FormatFaktor
                    Col_Q.Width = 72 * FormatFaktor
                    Col_S.Width = 72 * FormatFaktor

                Case Formulare.Ausrichtung.quer
                    ColName.Width = 265 * FormatFaktor
                    Col_U.Width = 170 * FormatFaktor
                    Col_I.Width = 170 * FormatFaktor
                    Col_DeltaU.Width = 170 * FormatFaktor
                    Col_P.Width = 80 * FormatFaktor
                    Col_Q.Width = 80 * FormatFaktor
                    Col_S.Width = 80 * FormatFaktor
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
            Return Formulare.SeitenMasse(Me.FormularGruppe.Format, Me.FormularGruppe.Ausrichtung)
        End Get
    End Property

    ReadOnly Property BerechnungenGroupedView() As System.ComponentModel.ICollectionView
        Get
            Return _berechnungenGroupedViewSource.View
        End Get
    End Property

    Public Function TextExport_CanExecute() As Boolean Implements IFormular.TextExport_CanExecute
        Return True
    End Function


    Public Function TextExport_ZeilenListe() As List(Of String) Implements IFormular.TextExport_ZeilenListe
        TextExport_ZeilenListe = New List(Of String)
        ' Starting at -1 makes the first entry print its group label, unless its GruppenID is
        ' itself -1.
        Dim aktuelleGruppe As Integer = -1
        Dim tempGroup As String
        Dim gEntry As clsListen.clsEintragBerechnungen
        ' The first header is fixed text. The others come from the column headers, so they carry
        ' the translated texts only after Page_Loaded has run.
        TextExport_ZeilenListe.Add("Ort/Anlage" & vbTab & Col_U.Header & vbTab & Col_I.Header & vbTab & Col_DeltaU.Header & vbTab & Col_P.Header & vbTab & Col_Q.Header & vbTab & Col_S.Header)
        ' Each entry of EingangsListe is cast to clsEintragBerechnungen; an entry of another type
        ' ends the loop with an invalid cast.
        For Each gEntry In Me.FormularGruppe.EingangsListe
            ' The label is written only on the first row of a run of equal GruppenIDs: IDs 3,3,5
            ' give label, empty, label. A later return to an earlier ID prints its label again.
            If aktuelleGruppe = gEntry.GruppenID Then
                tempGroup = ""
            Else
                tempGroup = gEntry.GruppenBezeichnung
                aktuelleGruppe = gEntry.GruppenID
            End If

            TextExport_ZeilenListe.Add(tempGroup & vbTab & gEntry.Col1_U & vbTab & gEntry.Col2_I & vbTab & gEntry.Col3_DeltaU & vbTab & gEntry.Col4_P & vbTab & gEntry.Col5_Q & vbTab & gEntry.Col6_S)
            gEntry = Nothing
        Next

    End Function

    Public Function CreatePage(ByVal Seite As Integer, ByVal SeitenGesamt As Integer, Projekt As clsProjekt) As FrameworkElement Implements IFormular.CreatePage

        ' Unlike AnlagenplanFormular, a new FormularPage is built on each call.
        Return New FormularPage(Me, Seite, SeitenGesamt, Projekt, True)

    End Function


    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        _berechnungenliste = New ObservableCollection(Of GroupableEntry)()

        _berechnungenGroupedViewSource = New CollectionViewSource()
        _berechnungenGroupedViewSource.Source = _berechnungenliste
        _berechnungenGroupedViewSource.GroupDescriptions.Clear()
        ' Grouping reads the Gruppe property of each GroupableEntry; entries with equal values
        ' share one group header.
        _berechnungenGroupedViewSource.GroupDescriptions.Add(New PropertyGroupDescription("Gruppe"))
        Me.GridDaten.ItemsSource = _berechnungenGroupedViewSource.View

    End Sub

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Me.ColName.Header = ""
        Me.Col_U.Header = Translate("Spannung U")
        Me.Col_I.Header = Translate("Strom I")
        Me.Col_DeltaU.Header = Translate("Spannungsfall")
        Me.Col_P.Header = Translate("Leistung") & " P"
        Me.Col_Q.Header = Translate("Leistung") & " Q"
        Me.Col_S.Header = Translate("Leistung") & " S"

    End Sub

End Class
