Imports System.Collections.ObjectModel
Imports Netzeditor

''' <summary>
''' Importfenster für Anlagen aus einer anderer Datenbank
''' </summary>
Partial Public Class AnlagenImport
    Inherits System.Windows.Window

    Private _anlagen As New ObservableCollection(Of clsAnlage)
    Private _projektVerwaltung As clsProjektverwaltung
    Private _SelektierteAnlage As clsAnlage = Nothing   ' von Nutzer zurzeit in der Ansicht selektierte Anlage
    Private _ZuImportierendeAnlage As clsAnlage = Nothing   ' Rückgabe-Anlage, nach Drücken des Import-Buttons 
    Private _DB_Quelle As SyviNor.clsDatabase


    Public ReadOnly Property Anlagen As ObservableCollection(Of clsAnlage)
        Get
            Return _anlagen
        End Get
    End Property

    Private ReadOnly Property SelektierteAnlage As clsAnlage
        Get
            Return _SelektierteAnlage
        End Get
    End Property

    Public ReadOnly Property ZuImportierendeAnlage As clsAnlage
        Get
            Return _ZuImportierendeAnlage
        End Get
    End Property


    Public Sub New(ByVal DB_Quelle As SyviNor.clsDatabase, projektVerwaltung As clsProjektverwaltung)

        InitializeComponent()

        _projektVerwaltung = projektVerwaltung
        _DB_Quelle = DB_Quelle
        ' Liste mit allen vorhanden Anlagen aufbauen
        Dim anlagenListe As New List(Of clsAnlage)
        ' The list comes back sorted by name and is copied into the observable collection once, so
        ' later changes in the source database are not shown.
        clsAnlage.AnlagenListe(DB_Quelle, Nothing, anlagenListe, clsAnlage.enmSortierNach.Bezeichnung)
        For Each a As clsAnlage In anlagenListe
            _anlagen.Add(a)
        Next

        ' Callers read ZuImportierendeAnlage after the dialog closes, and Nothing there means no
        ' import, e.g. after Cancel or closing the window.
        _ZuImportierendeAnlage = Nothing

    End Sub

    ''' <summary>
    ''' Dateidialog für die Projektdatei, aus der eine Anlage importiert wird
    ''' </summary>
    Public Shared Sub OeffnenDialogInitialisieren(ByVal ofd As Microsoft.Win32.OpenFileDialog)
        ofd.InitialDirectory = InstromKernel.Anwendung.Projektpfad
        ofd.Filter = InstromKernel.Anwendung.Translate("Projektdatei") & "|*.mdb"
        ofd.Title = InstromKernel.Anwendung.Translate("Anlage importieren")
    End Sub

    ''' <summary>
    ''' Setzen aller beschriftungen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Beschriftungen
        ButtonImport.Content = InstromKernel.Anwendung.Translate("Import")
        ButtonCancel.Content = InstromKernel.Anwendung.Translate("Abbrechen")
        ColumnBezeichnung.Header = InstromKernel.Anwendung.Translate("Anlagenbezeichnung")
        ColumnTyp.Header = InstromKernel.Anwendung.Translate("Typ")
        ColumnAnwender.Header = InstromKernel.Anwendung.Translate("Bearbeitet von")
        ColumnErstellt.Header = InstromKernel.Anwendung.Translate("erstellt")
        ColumnGespeichert.Header = InstromKernel.Anwendung.Translate("geändert")
        ColumnKommentar.Header = InstromKernel.Anwendung.Translate("Kommentar")
        ColumnVDE.Header = InstromKernel.Anwendung.Translate("Prüfung nach")
    End Sub

    ''' <summary>
    ''' Selektion der Anlage
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub GridViewAnlagen_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        ' With single selection mode only one installation can be selected, and the Import button
        ' follows whether one is.
        If GridViewAnlagen.SelectedItem IsNot Nothing Then 'als Sicherheit - sollte aber nicht vorkommen nach der Einstellung der Attribute
            _SelektierteAnlage = CType(GridViewAnlagen.SelectedItem, clsAnlage)
            ButtonImport.IsEnabled = True
        Else
            _SelektierteAnlage = Nothing
            ButtonImport.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Import-Button wurde gedrückt --> Import
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonImport_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonImport.Click
        ImportAnlage()
    End Sub

    ''' <summary>
    ''' Abbrechen-Button wurde gedrückt --> Fenster schließen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        ' Cancel closes without setting a result, so ZuImportierendeAnlage stays Nothing.
        [Close]()
    End Sub

    ''' <summary>
    ''' A double-click goes through the same checks as the Import button, including the
    ''' basic-edition refusal.
    ''' </summary>
    Private Sub GridViewAnlagen_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ImportAnlage()
    End Sub

    Private Sub ImportAnlage()
        ' This reads the list's current selection rather than _SelektierteAnlage, so a
        ' double-click with nothing selected leaves the result Nothing and the window stays open.
        _ZuImportierendeAnlage = CType(GridViewAnlagen.SelectedItem, clsAnlage)

        If _ZuImportierendeAnlage IsNot Nothing Then
            'Abfrage ob Basisversion, dann darf keine Gewerbeanlage bearbeitet werden
            If InstromKernel.Anwendung.IstBasisversion Then
                If _ZuImportierendeAnlage.Gewerbe Then
                    ' Resetting here keeps a refused commercial installation from reaching the
                    ' caller, and the window stays open so another one can be picked.
                    _ZuImportierendeAnlage = Nothing
                    InstromKernel.Anwendung.HinweisGewerbeAnlage()
                    Exit Sub
                End If
            End If
            'Fenster schließen
            [Close]()
        End If
    End Sub
End Class
