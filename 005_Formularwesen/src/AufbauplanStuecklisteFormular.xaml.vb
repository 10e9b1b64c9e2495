' Lists the parts of a distribution board as a grouped parts table that can be printed and
' exported as tab-separated text. Stuecklisteneintrag holds one immutable row, and rows added to
' Ausgabeliste reach the DataGrid through a CollectionViewSource grouped by a Gruppe property.
' Setting FormularGruppe scales the column widths to the paper format and orientation, so it must
' happen after construction has created the columns. Headers are translated on Loaded, and the
' text export reuses them. The export reads its rows from FormularGruppe.EingangsListe rather than
' from Ausgabeliste.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Markup
Imports InstromKernel
Imports Verteilerplaene


''' <summary>
''' Erstellt ein Ausdruck der Stückliste eines Verteilerschranks.
''' </summary>
Public Class AufbauplanStuecklisteFormular
    Inherits Page
    Implements IFormular, IListenFormular

    ''' <summary>
    ''' One row of the parts list. All its values are fixed by the constructor, while grouping data
    ''' such as GruppenID and GruppenBezeichnung come from the GroupableEntry base.
    ''' </summary>
    Public Class Stuecklisteneintrag
        Inherits Netzeditor.GroupableEntry
        Private _BMK As String
        Private _Bezeichnung As String
        Private _Typ As String
        Private _Groesse As String
        Private _Daten As String
        Private _Anschluss As String
        
        Sub New(ByVal bmk As String, ByVal bezeichnung As String, ByVal typ As String, ByVal groesse As String, daten As String, anschluss As String)
            _BMK = bmk
            _Bezeichnung = bezeichnung
            _Typ = typ
            _Groesse = groesse
            _Daten = daten
            _Anschluss = anschluss
        End Sub

        Public ReadOnly Property BMK As String
            Get
                Return _BMK
            End Get
        End Property
        Public ReadOnly Property Bezeichnung As String
            Get
                Return _Bezeichnung
            End Get
        End Property
        Public ReadOnly Property Typ As String
            Get
                Return _Typ
            End Get
        End Property
        Public ReadOnly Property Groesse As String
            Get
                Return _Groesse
            End Get
        End Property


        Public ReadOnly Property Daten As String
            Get
                Return _Daten
            End Get

        End Property
        Public ReadOnly Property Anschluss As String
            Get
                Return _Anschluss
            End Get

        End Property
    End Class
    Private _Stueckliste As ObjectModel.ObservableCollection(Of Netzeditor.GroupableEntry)
    Private _FormularGruppe As FormularGruppe
    Private _formularName As String
    Private ReadOnly _groupedViewSource As CollectionViewSource

    Public ReadOnly Property Ausgabeliste As ObjectModel.ObservableCollection(Of Netzeditor.GroupableEntry) Implements IListenFormular.Ausgabeliste
        Get
            Return _Stueckliste
        End Get
    End Property
    Public ReadOnly Property HasEinspeiseinfo As Boolean Implements IListenFormular.HasEinspeiseinfo
        Get
            Return False
        End Get
    End Property
    Public Property FormularGruppe() As FormularGruppe Implements IFormular.FormularGruppe
        Get
            Return _FormularGruppe
        End Get
        Set(ByVal value As FormularGruppe)
            _FormularGruppe = value
            ' Widths are designed for A4 and multiplied by the width ratio of the chosen format.
            ' For A3 landscape the factor is 420/297 ≈ 1.414, so colBMK becomes about 99.
            Dim Faktor As Double = Formulare.A4FormatFaktorWidth(_FormularGruppe.Format, _FormularGruppe.Ausrichtung)
            If _FormularGruppe.Ausrichtung = Formulare.Ausrichtung.hoch Then
                colDummy.Width = 18 * Faktor
                colBMK.Width = 70 * Faktor
                colBezeichnung.Width = 160 * Faktor
                colTyp.Width = 150 * Faktor
                colGroesse.Width = 110 * Faktor
                colDaten.Width = 170 * Faktor
                ' In portrait the connection column gets zero width and so is not visible, leaving
                ' its space to the other columns.
                colAnschluss.Width = 0 * Faktor
            ElseIf _FormularGruppe.Ausrichtung = Formulare.Ausrichtung.quer Then
                colDummy.Width = 20 * Faktor
                colBMK.Width = 70 * Faktor
                colBezeichnung.Width = 190 * Faktor
                colTyp.Width = 160 * Faktor
                colGroesse.Width = 110 * Faktor
                colDaten.Width = 210 * Faktor
                colAnschluss.Width = 270 * Faktor
            End If
        End Set
    End Property

    Public Property FormularName As String Implements IFormular.FormularName
        Set(ByVal Wert As String)
            _formularName = Wert
        End Set
        Get
            Return _formularName
        End Get
    End Property
    Public Sub PrepareForPrint() Implements IFormular.PrepareForPrint

    End Sub
    Public Sub PrepareForDisplayMode() Implements IFormular.PrepareForDisplayMode

    End Sub
    Public Function TextExport_CanExecute() As Boolean Implements IFormular.TextExport_CanExecute
        Return True
    End Function
    Public Function TextExport_ZeilenListe() As List(Of String) Implements IFormular.TextExport_ZeilenListe
        Dim Zeilen As New List(Of String)
        ' Starts at -1 so the first entry prints its group label unless its GruppenID is itself
        ' -1.
        Dim GruppenID As Integer = -1
        Zeilen.Add("Verteiler" & vbTab & colBMK.Header & vbTab & colBezeichnung.Header & vbTab & colTyp.Header & vbTab & colGroesse.Header & vbTab & colDaten.Header & vbTab & colAnschluss.Header) ' Kopfzeile im Text einfügen
        ' Every item of EingangsListe must be a Stuecklisteneintrag, since the loop casts each one
        ' and throws otherwise.
        For Each Eintrag As Stuecklisteneintrag In FormularGruppe.EingangsListe
            Dim Gruppe As String
            ' The group label appears only on the first row of each consecutive run of equal
            ' GruppenID, so IDs 1, 1, 2 give label, empty, label. A group split apart by another
            ' group is labelled again.
            If GruppenID = Eintrag.GruppenID Then
                Gruppe = ""
            Else
                Gruppe = Eintrag.GruppenBezeichnung
                GruppenID = Eintrag.GruppenID
            End If
            Zeilen.Add(Gruppe & vbTab & Eintrag.BMK & vbTab & Eintrag.Bezeichnung & vbTab & Eintrag.Typ & vbTab & Eintrag.Groesse & vbTab & Eintrag.Daten & vbTab & Eintrag.Anschluss)
        Next
        Return Zeilen
    End Function

    Public ReadOnly Property PageSize As System.Windows.Size Implements IFormular.PageSize
        Get
            Return Formulare.SeitenMasse(Me.FormularGruppe.Format, Me.FormularGruppe.Ausrichtung)
        End Get
    End Property

    Public Function CreatePage(Seite As Integer, SeitenGesamt As Integer, Projekt As Netzeditor.clsProjekt) As System.Windows.FrameworkElement Implements IFormular.CreatePage
        ' Unlike the single reused list data, a fresh FormularPage is built for every page
        ' requested.
        Return New FormularPage(Me, Seite, SeitenGesamt, Projekt, False)
    End Function
    Sub New()
        InitializeComponent()
        _Stueckliste = New ObjectModel.ObservableCollection(Of Netzeditor.GroupableEntry)
        _groupedViewSource = New CollectionViewSource
        ' The view source wraps the collection, so rows added later to Ausgabeliste show up in the
        ' grid without rebinding.
        _groupedViewSource.Source = _Stueckliste
        _groupedViewSource.GroupDescriptions.Clear()
        _groupedViewSource.GroupDescriptions.Add(New PropertyGroupDescription("Gruppe"))
        ' The grid binds to the grouped view, not to the raw collection.
        GridDaten.ItemsSource = _groupedViewSource.View
    End Sub

    ''' <summary>
    ''' The export header line reads these column headers, so it shows translated text only after
    ''' the page has loaded.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        colBMK.Header = Anwendung.Translate("BMK")
        colBezeichnung.Header = Anwendung.Translate("Bezeichnung")
        colTyp.Header = Anwendung.Translate("Typ")
        colDaten.Header = Anwendung.Translate("Daten")
        colAnschluss.Header = Anwendung.Translate("Anschluss")
    End Sub
End Class
