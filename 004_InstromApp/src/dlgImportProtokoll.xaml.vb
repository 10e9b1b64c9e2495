' A WPF dialog that lists an installation's import warnings or hints in a grid and marks the
' matching network object when a row is selected. Loaded sets the texts and checks a radio button.
' The Checked handler then fills the grid, selects the first row and requests a re-layout.
' LayoutUpdated consumes the NewArrange flag and moves the dialog once per request. Unloaded
' clears the dialog reference held by Projektverwaltung.
Imports System.Windows
Imports System.Windows.Controls
Imports Netzeditor
Imports SyviNor
Imports InstromKernel

Public Class dlgImportProtokoll


#Region "Member"

   Private Property Anlage As clsAnlage
   Private Property Projektverwaltung As clsProjektverwaltung

   ''' <summary>
   ''' FirstActivated makes Activated request positioning only on the first activation.
   ''' </summary>
   Private FirstActivated As Boolean = True
   ''' <summary>
   ''' NewArrange is reset in LayoutUpdated before SetPosition runs, so the Left/Top change does not
   ''' reposition again on later layout passes.
   ''' </summary>
   Private NewArrange As Boolean = False

#End Region

#Region "Konstruktor"

   Public Sub New(Projektverwaltung As clsProjektverwaltung, Anlage As clsAnlage)
      MyBase.New()
      InitializeComponent()
      Me.Anlage = Anlage
      Me.Projektverwaltung = Projektverwaltung
   End Sub

#End Region

#Region "Functions"

   Private Sub dlgImportProtokoll_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
      If FirstActivated Then
         NewArrange = True
         FirstActivated = False
      End If
   End Sub

   ''' <summary>
   ''' Forces a synchronous layout so ActualWidth/ActualHeight are current, then flags the next
   ''' LayoutUpdated to reposition.
   ''' </summary>
   Private Sub SetArrange()

         Me.InvalidateArrange()
         Me.UpdateLayout()
         NewArrange = True

   End Sub

   Private Sub SetPosition()
      ' The dialog's right edge sits 8 units inside the main window's right edge. Example: Left
      ' 100, width 1000, dialog width 300 gives 100 + 692 = 792.
      Me.Left = Anwendung.Hauptfenster.Left + (Anwendung.Hauptfenster.ActualWidth - Me.ActualWidth - 8.0)
      ' Centers vertically with the same 8-unit margin. Example: Top 50, height 800, dialog height
      ' 400 gives 50 + 392/2 = 246.
      Me.Top = Anwendung.Hauptfenster.Top + (Anwendung.Hauptfenster.ActualHeight - Me.ActualHeight - 8.0) / 2
   End Sub

   Private Sub dlgImportProtokoll_LayoutUpdated(sender As Object, e As System.EventArgs) Handles Me.LayoutUpdated
      If NewArrange = True Then
         NewArrange = False
         SetPosition()
      End If
   End Sub

#End Region

#Region "Eventhandler"

   Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

      DataGridMeldungen.Columns(0).Header = Anwendung.Translate("Löschen") 'Delete
      DataGridMeldungen.Columns(1).Header = Anwendung.Translate("Import Id")
      DataGridMeldungen.Columns(2).Header = Anwendung.Translate("Bezeichnung")
      DataGridMeldungen.Columns(3).Header = Anwendung.Translate("Meldung")

      Me.RadioButtonHinweise.Content = String.Format(Anwendung.Translate("Hinweise ({0})"), Anlage.AnzahlImportHinweise())
      Me.RadioButtonWarnungen.Content = String.Format(Anwendung.Translate("Warnungen ({0})"), Anlage.AnzahlImportWarnungen())

      Me.Title = String.Format(Anwendung.Translate("Import Protokoll für die Anlage '{0}'"), Anlage.Bezeichnung)
      Me.TextBlockHinweis.Text = Anwendung.Translate("Hinweis") & ":"
      Me.TextBlockInfo.Text = Anwendung.Translate("weitere Import Informationen") & ":"

      Me.TextBlockHinweisMeldung.Text = Anwendung.Translate("Die zugehörigen Objekte im Netzplan werden automatisch markiert, wenn eine Zeile ausgewählt wird.")

      ' Warnings take precedence; with none, the warning button is disabled and hints are shown.
      If Anlage.ImportWarnungen IsNot Nothing AndAlso Anlage.ImportWarnungen.Count > 0 Then
         Me.RadioButtonWarnungen.IsChecked = True 'Aktivieren
      Else
         Me.RadioButtonWarnungen.IsEnabled = False 'Deaktivieren
         Me.RadioButtonHinweise.IsChecked = True 'Aktivieren
      End If

      ' Both buttons can end up disabled while hints stay checked, leaving an empty grid.
      If Anlage.ImportHinweise Is Nothing OrElse Not Anlage.ImportHinweise.Count > 0 Then
         Me.RadioButtonHinweise.IsEnabled = False 'Deaktivieren
      End If

   End Sub

   Private Sub DataGridMeldungen_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles DataGridMeldungen.SelectionChanged

      Try

         If Me.DataGridMeldungen.SelectedValue IsNot Nothing Then

            ' DirectCast throws if the selected value is another type; the Catch below reports it.
            Dim ProtokollEintrag As clsProtokollEintrag = DirectCast(Me.DataGridMeldungen.SelectedValue, clsProtokollEintrag)
            Dim Objekt As clsObjekt = Nothing

            If ProtokollEintrag IsNot Nothing Then

               Objekt = Projektverwaltung.Netz.GetObjektByID(ProtokollEintrag.ObjektId)

            End If

            If Objekt IsNot Nothing Then

               Me.TextBoxKommntar.Text = ProtokollEintrag.Kommentar

               ' For a branch, its Leitung is marked and scrolled to instead of the branch itself.
               If TypeOf (Objekt) Is clsZweig Then
                  Objekt = DirectCast(Objekt, clsZweig).Leitung
               End If


               ' Marks the object, scrolls the editor to it, then triggers a redraw so the marking
               ' becomes visible.
               DirectCast(Projektverwaltung.Netz.NetzBefehle, clsNetzBearbeiten).SetMarkierung(Objekt, 1S)

               DirectCast(Anwendung.Hauptfenster, MainWindow).EditorControl.ScrollInto(Objekt, 200)

               Projektverwaltung.Netz.NetzBefehle.EventNetzNeuzeichnen()

            Else

               ' Clears the previous comment so it is not shown for an entry without an object.
               Me.TextBoxKommntar.Text = ""
               Anwendung.Hinweis(Anwendung.Translate("Zugehöriges Objekt nicht gefunden"), "", MessageBoxButton.OK, Nothing)

            End If

         End If

      Catch ex As Exception
         AppError.Message(ex, False)
      End Try

   End Sub

   Private Sub dlgImportProtokoll_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
      ' Removes Projektverwaltung's reference so it no longer points at the closed dialog.
      Projektverwaltung.DialogImportprotokoll = Nothing
   End Sub

   Private Sub RadioButtonWarnungen_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RadioButtonWarnungen.Checked
      DataGridMeldungen.ItemsSource = Anlage.ImportWarnungen
      ' Selecting index 0 raises SelectionChanged, so the first entry's object is marked at once.
      DataGridMeldungen.SelectedIndex = 0
      SetArrange()
   End Sub

   Private Sub RadioButtonHinweise_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RadioButtonHinweise.Checked
      DataGridMeldungen.ItemsSource = Anlage.ImportHinweise
      DataGridMeldungen.SelectedIndex = 0
      SetArrange()
   End Sub

#End Region

End Class
