''' <summary>
''' Picks the customer/project pair whose data fills the cover sheet of a newly imported project.
''' The first pair is preselected.
''' </summary>
Partial Public Class dlgKundeProjektAuswahl
    Inherits System.Windows.Window

    ''' <summary>
    ''' The caller's collection is bound directly as the grid's ItemsSource and the first row is
    ''' selected; column headers are set by index, so the grid needs at least two columns.
    ''' </summary>
    Public Sub New(ProjektAuswahlliste As System.Collections.ObjectModel.ObservableCollection(Of clsProjektImportAnlage))
        InitializeComponent()
        DataGridKundeProjekt.ItemsSource = ProjektAuswahlliste
        DataGridKundeProjekt.SelectedIndex = 0
        Me.Title = Anwendung.Translate("Deckblatt")
        TextBlockHinweis.Text = Anwendung.Translate("Kunde und Projekt für das Deckblatt wählen")
        DataGridKundeProjekt.Columns(0).Header = Anwendung.Translate("Kunde")
        DataGridKundeProjekt.Columns(1).Header = clsProjektImport.Def.Bezeichnung_Projekt
        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")
    End Sub

    ''' <summary>
    ''' Reads the grid's current selection, so the result is Nothing when no row is selected and
    ''' changes whenever the user picks another row.
    ''' </summary>
    Public ReadOnly Property ProjektImportAnlage As clsProjektImportAnlage
        Get
            Return CType(DataGridKundeProjekt.SelectedItem, clsProjektImportAnlage)
        End Get
    End Property

    ''' <summary>
    ''' Without a selection the click does nothing and the dialog stays open; setting DialogResult
    ''' to True closes a dialog opened with ShowDialog and reports acceptance.
    ''' </summary>
    Private Sub ButtonAccept_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAccept.Click
        If ProjektImportAnlage Is Nothing Then Return
        Me.DialogResult = True
    End Sub

End Class
