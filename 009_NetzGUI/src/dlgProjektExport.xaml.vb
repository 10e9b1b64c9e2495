' Lets the user pick which installations of the loaded project to export, choose a new or an
' existing target file, and then runs the export on a BackgroundWorker. The constructor fills each
' row's element count and project name, and Start checks the selection and name uniqueness,
' prepares ProjektExport and loads the associations on the UI thread. DoWork then loads each
' active installation into a fresh network, transforms it, optionally checks the shutdown
' condition and writes it, reporting progress back to the bar. RunWorkerCompleted saves and closes
' on success. The rows, the BenutzerAbbruch flag and the saved AppError limit are shared by Start,
' Abbruch, Closed and the worker handlers.
Imports Netzeditor
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports SyviNor
Imports Microsoft.Win32
Imports InstromKernel

''' <summary>
''' Interaktionslogik für dlgProjektExport.xaml
''' </summary>
Partial Public Class dlgProjektExport

    ''' <summary>
    ''' Declared WithEvents so the worker Handles clauses attach to whichever instance Start
    ''' assigns; a new worker is created per run, and the field stays Nothing until the first Start,
    ''' hence the null checks in Closed and Abbruch.
    ''' </summary>
    Private WithEvents worker As BackgroundWorker

    ''' <summary>
    ''' Set to True as soon as AnlagenplanLaden is entered, whether or not the load succeeds, and
    ''' never reset here.
    ''' </summary>
    Public Property Reloaded As Boolean = False

    ''' <summary>
    ''' ProjektAnlagenListe: Liste aller verfügbaren Projekt-Anlagen
    ''' </summary>
    Public Property ProjektAnlagenListe As ObservableCollection(Of clsProjektExportAnlage)

    ''' <summary>
    ''' Projekt im XML-Format exportieren
    ''' </summary>
    Private ProjektExport As clsProjektExport

    ''' <summary>
    ''' BenutzerAbbruch: wird gesetzt falls Benutzerabbruch
    ''' </summary>
    Public BenutzerAbbruch As Boolean = False

    ''' <summary>
    ''' MaxDisplayErrors_alt: Anzahl der Fehlermeldungen, bevor AppError keine Fehler mehr meldet
    ''' </summary>
    Private MaxDisplayErrors_alt As Integer

    ''' <summary>
    ''' Netz aktuell: Netz, welches exportiert werden soll
    ''' </summary>
    Private Netz_aktuell As clsNetz

    ''' <summary>
    ''' Filled only for the DDS_CAD export type; when it is non-empty, Start skips both file dialogs
    ''' and uses it directly as the target file.
    ''' </summary>
    Private DefaultFileName As String = Nothing

    ''' <summary>
    ''' The grid is bound to the caller's own collection, so Aktiv, AnzahlElemente, ProjektGebaeude
    ''' and Status are written into the caller's objects.
    ''' </summary>
    Public Sub New(ProjektExport As clsProjektExport, ProjektAnlagenListe As ObservableCollection(Of clsProjektExportAnlage), Netz As clsNetz)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Me.ProjektAnlagenListe = ProjektAnlagenListe
        Me.ProjektExport = ProjektExport

        Me.Netz_aktuell = Netz

        ' With exactly one installation there is nothing to choose, so that row is preselected and
        ' the selection group is hidden.
        If ProjektAnlagenListe.Count = 1 Then
            ProjektAnlagenListe.Item(0).Aktiv = True
            GroupBoxExportieren.Visibility = Windows.Visibility.Collapsed
        Else
            GroupBoxExportieren.Visibility = Windows.Visibility.Visible
        End If

        Me.DataGridProjektAnlagen.ItemsSource = ProjektAnlagenListe
        Me.DataGridProjektAnlagen.CanUserAddRows = False

        Dim iAnzahlElementeNetz As Integer
        Dim iAnzahlElementeBaustromverteiler As Integer

        For Each ProjektAnlage In ProjektAnlagenListe

            ' The counts come back through the output arguments; if either read fails the loop
            ' stops, and this row and all later rows keep their previous count and project name.
            If Not ProjektExport.Projekt.LeseAnzahlElemente(ProjektAnlage.Anlage, clsDef.enmClassID.Zweig, iAnzahlElementeNetz) Then Exit For
            If Not ProjektExport.Projekt.LeseAnzahlElemente(ProjektAnlage.Anlage, clsDef.enmClassID.Baustromverteiler, iAnzahlElementeBaustromverteiler) Then Exit For

            ' The row count is branches plus site distributors, e.g. 12 branches and 3
            ' distributors give 15; the progress bar and the Alle button depend on this number.
            ProjektAnlage.AnzahlElemente = iAnzahlElementeNetz + iAnzahlElementeBaustromverteiler

            ' Every row gets the same project name, so duplicate detection in
            ' PruefeAnlagenBezeichnung1 really distinguishes rows by VerteilerEbene1; without a
            ' cover sheet name, a project file "Haus.mdb" yields "Haus".
            If String.IsNullOrEmpty(ProjektExport.Projekt.Deckblatt.Projektname) Then
                ProjektAnlage.ProjektGebaeude = Path.GetFileNameWithoutExtension(clsProjekt.ProjektDateiname)
            Else
                ProjektAnlage.ProjektGebaeude = ProjektExport.Projekt.Deckblatt.Projektname
            End If
        Next

        Me.DataGridProjektAnlagen.ItemsSource = ProjektAnlagenListe
        Me.DataGridProjektAnlagen.CanUserAddRows = False


        ' If the DDS_CAD type supplies a default file name, the mode choice is hidden, but the
        ' state of RadioButtonNeueDatei still decides NeueDatei in Start.
        If clsProjektExport.Def.Typ = enmXML_Typ.DDS_CAD Then
            If clsProjektExport.Def.DDS_DefaultFileName(DefaultFileName, "ImportFromEpInstrom.dds") Then
                GroupBoxModus.Visibility = Windows.Visibility.Collapsed
            End If
        End If


    End Sub

    ''' <summary>
    ''' AnzahlAktiverAnlagen: Anzahl der aktiven Anlagen; Anlagen können über die Checkbox in der entsprechenden Zeile willkürlich aktiv oder inaktiv geschaltet werden
    ''' </summary>
    Private ReadOnly Property AnzahlAktiverAnlagen() As Integer
        Get
            ' Counts rows whose export checkbox is set; Start refuses to run when this is 0.
            Dim iAnzahlAktiverAnlagen As Integer = 0

            For Each ProjektAnlage In ProjektAnlagenListe
                If ProjektAnlage.Aktiv = True Then iAnzahlAktiverAnlagen += 1
            Next
            Return iAnzahlAktiverAnlagen
        End Get
    End Property

    ''' <summary>
    ''' AnzahlAktiverElemente: Anzahl aller Elemente der aktuell aktiven Anlagen
    ''' </summary>
    Private ReadOnly Property AnzahlAktiverElemente() As Integer
        Get
            ' Sums AnzahlElemente over active rows only; inactive rows contribute nothing even if
            ' they have elements.
            Dim iAnzahlAktiverElemente As Integer = 0

            For Each ProjektAnlage In ProjektAnlagenListe
                If ProjektAnlage.Aktiv = True Then iAnzahlAktiverElemente += ProjektAnlage.AnzahlElemente
            Next
            Return iAnzahlAktiverElemente
        End Get
    End Property


    ''' <summary>
    ''' AnzahlGesamtschritte: Anzahl der gesamten auszuführenden Schritte beim einlesen
    ''' </summary>
    Private ReadOnly Property AnzahlGesamtschritte() As Integer
        Get
            ' Each active installation advances progress twice by its element count, once before
            ' loading and once before writing; with active rows of 10 and 30 elements the total is
            ' 80, and the bar reads 12, 25, 62 and 100 percent.
            Return AnzahlAktiverElemente * 2
        End Get
    End Property


    ''' <summary>
    ''' Builds the key "ProjektGebaeude/VerteilerEbene1" for each active row and stops at the first
    ''' repeat; two active rows keyed "Haus/UV1" produce the message for the second one, and the
    ''' comparison is case-sensitive.
    ''' </summary>
    Private Function PruefeAnlagenBezeichnung1() As Boolean

        Dim Projekte As New List(Of String)()

        For Each ProjektAnlage In ProjektAnlagenListe
            If ProjektAnlage.Aktiv = False Then Continue For

            If Projekte.Contains(ProjektAnlage.ProjektGebaeude & "/" & ProjektAnlage.VerteilerEbene1) Then
                ' Placeholder {0} receives the duplicated key and {1} the export type's label for
                ' the project.
                Anwendung.Hinweis(String.Format(Anwendung.Translate("{1}/Verteiler mit der Bezeichnung {0} ist mehrfach vorhanden. Bitte ändern Sie die Bezeichnung."), ProjektAnlage.ProjektGebaeude & "/" & ProjektAnlage.VerteilerEbene1, clsProjektExport.Def.Bezeichnung_Projekt), "", MessageBoxButton.OK, Nothing)
                Return False
            End If

            Projekte.Add(ProjektAnlage.ProjektGebaeude & "/" & ProjektAnlage.VerteilerEbene1)
        Next

        Return True
    End Function

    ''' <summary>
    ''' MaxDisplayErrors_alt is still 0 if no run was started, so the AppError limit is only
    ''' restored after a Start has saved it; cancellation is only a request that DoWork notices
    ''' between steps.
    ''' </summary>
    Private Sub dlgProjektExport_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        If (MaxDisplayErrors_alt > 0) Then AppError.MaxDisplayErrors = MaxDisplayErrors_alt

        If (Not worker Is Nothing) Then
            If (worker.IsBusy) Then
                worker.CancelAsync()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The column indexes 0 to 5 must match the column order defined in the XAML.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ButtonStart.Content = Anwendung.Translate("Start")
        ButtonClose.Content = Anwendung.Translate("Schließen")
        ButtonAlle.Content = Anwendung.Translate("Alle")
        ButtonKeine.Content = Anwendung.Translate("Keine")

        ' The inner word is translated first and the combined title is passed through Translate
        ' again.
        Me.Title = Anwendung.Translate(clsProjektExport.Def.MeineBezeichnung & " " & Anwendung.Translate("Export"))

        GroupBoxModus.Header = Anwendung.Translate("Modus")
        RadioButtonNeueDatei.Content = Anwendung.Translate("Neue Datei erstellen")
        RadioButtonVorhandeneDatei.Content = Anwendung.Translate("Anlagen hinzufügen oder ersetzen")
        RadioButtonVorhandeneDatei.ToolTip = Anwendung.Translate("Zu einer bereits vorhandenen Export-Datei werden Anlagen hinzugefügt. Wenn der Name belegt ist, werden die Anlagen nach einer Rückfrage überschrieben.")

        DataGridProjektAnlagen.Columns.Item(0).Header = Anwendung.Translate("Anlage") & " (" & Anwendung.Translate("Quelle") & ")"
        DataGridProjektAnlagen.Columns.Item(1).Header = Anwendung.Translate("Elemente")
        DataGridProjektAnlagen.Columns.Item(2).Header = Anwendung.Translate("exportieren")
        DataGridProjektAnlagen.Columns.Item(3).Header = clsProjektExport.Def.Bezeichnung_Projekt
        DataGridProjektAnlagen.Columns.Item(4).Header = clsProjektExport.Def.Bezeichnung_Anlage
        DataGridProjektAnlagen.Columns.Item(5).Header = Anwendung.Translate("Status")
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As RoutedEventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only rows with at least one element are switched on; rows with zero elements keep whatever
    ''' state they had.
    ''' </summary>
    Private Sub ButtonAlle_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAlle.Click
        For Each ProjektAnlage In ProjektAnlagenListe
            If ProjektAnlage.AnzahlElemente > 0 Then ProjektAnlage.Aktiv = True
        Next
    End Sub

    Private Sub ButtonKeine_Click(sender As Object, e As RoutedEventArgs) Handles ButtonKeine.Click
        For Each ProjektAnlage In ProjektAnlagenListe
            ProjektAnlage.Aktiv = False
        Next
    End Sub


    ''' <summary>
    ''' Everything up to RunWorkerAsync runs synchronously on the UI thread, and each early return
    ''' must undo the UI changes made so far.
    ''' </summary>
    Private Sub ButtonStart_Click(sender As Object, e As RoutedEventArgs) Handles ButtonStart.Click

        ' A previous run that is still stopping must finish before a new one can start.
        If worker IsNot Nothing AndAlso worker.IsBusy Then Return

        If AnzahlAktiverAnlagen = 0 Then
            Anwendung.Hinweis(Anwendung.Translate("Es wurden noch keine Anlagen ausgewählt!"), "", MessageBoxButton.OK, Nothing)
            Return
        End If

        ' Name duplicates are checked before any UI state changes, so this return needs no
        ' cleanup.
        If PruefeAnlagenBezeichnung1() = False Then Return

        ' Statuses of the previous run are cleared, so rows skipped after a failure show an empty
        ' status.
        For Each ProjektAnlage In ProjektAnlagenListe
            ProjektAnlage.Status = ""
        Next

        ' The grid stays read-only until an abort, a failed preparation or a failed completion
        ' makes it editable again.
        DataGridProjektAnlagen.IsReadOnly = True

        BenutzerAbbruch = False

        ' Abort stays disabled during the synchronous preparation and is enabled only once the
        ' worker exists.
        ButtonAbbruch.IsEnabled = False
        ImportProgressBar.Value = 0
        ImportProgressBar.Minimum = 0
        ImportProgressBar.Maximum = 100

        StackPanelProgressBar.Visibility = Windows.Visibility.Visible
        DockPanelButtons.Visibility = Windows.Visibility.Collapsed

        ProjektExport.NeueDatei = RadioButtonNeueDatei.IsChecked.Value
        Dim Ok As Boolean

        If ProjektExport.NeueDatei Then
            TextBlockProgress.Text = Anwendung.Translate("Neue Exportdatei")

            Dim DateiDialog As New Microsoft.Win32.SaveFileDialog()
            DateiDialog.Title = Anwendung.Translate("Neue Exportdatei")
            DateiDialog.Filter = clsProjektExport.Def.MeineBezeichnung & " |*" & clsProjektExport.Def.Extension

            If String.IsNullOrEmpty(DefaultFileName) Then
                ' The proposed name swaps ".mdb" in the project file name for the export
                ' extension, e.g. "Haus.mdb" becomes "Haus" plus that extension.
                DateiDialog.FileName = Replace(Path.GetFileName(clsProjekt.ProjektDateiname), ".mdb", clsProjektExport.Def.Extension)
                DateiDialog.InitialDirectory = Anwendung.Exportpfad

                ' Ok is False when the user cancels the dialog; the file name is still stored but
                ' the early return below prevents its use.
                Ok = DateiDialog.ShowDialog.Value
                ProjektExport.DateinameZiel = DateiDialog.FileName
            Else
                Ok = True
                ProjektExport.DateinameZiel = DefaultFileName
            End If

        Else
            TextBlockProgress.Text = String.Format(Anwendung.Translate("Vorhandene Exportdatei"))

            Dim DateiDialog As New Microsoft.Win32.OpenFileDialog()
            DateiDialog.Title = Anwendung.Translate("Vorhandene Exportdatei")
            DateiDialog.Filter = clsProjektExport.Def.MeineBezeichnung & " |*" & clsProjektExport.Def.Extension

            If String.IsNullOrEmpty(DefaultFileName) Then
                DateiDialog.InitialDirectory = Anwendung.Exportpfad
                DateiDialog.Multiselect = False

                Ok = DateiDialog.ShowDialog.Value
                ProjektExport.DateinameZiel = DateiDialog.FileName
            Else
                Ok = True
                ProjektExport.DateinameZiel = DefaultFileName
            End If
        End If


        If Ok Then
            If ProjektExport.NeueDatei Then
                TextBlockProgress.Text = String.Format(Anwendung.Translate("Schreibe Projektdaten"))
            Else
                TextBlockProgress.Text = String.Format(Anwendung.Translate("Lese Exportdatei"))
            End If
            ' Vorbereiten receives the whole list, not only the active rows.
            Ok = ProjektExport.Vorbereiten(ProjektAnlagenListe)
        End If

        TextBlockProgress.Text = String.Format(Anwendung.Translate("Lese Zuordnungstabelle"))

        ' OrElse ensures LoadAssociations is only called when the file choice and Vorbereiten both
        ' succeeded; on failure the progress panel is hidden again and Abort stays disabled.
        If Ok = False OrElse ProjektExport.LoadAssociations() = False Then
            StackPanelProgressBar.Visibility = Windows.Visibility.Collapsed
            DockPanelButtons.Visibility = Windows.Visibility.Visible

            DataGridProjektAnlagen.IsReadOnly = False

            Return
        End If

        'Exporthauptteil 
        worker = New BackgroundWorker()
        worker.WorkerReportsProgress = True
        worker.WorkerSupportsCancellation = True

        ButtonAbbruch.IsEnabled = True

        ' The current AppError limit is saved and replaced by -1 for the run, then restored in
        ' RunWorkerCompleted or Closed; LastException is cleared so that completion can pick up
        ' errors recorded during this run only.
        MaxDisplayErrors_alt = AppError.MaxDisplayErrors
        AppError.MaxDisplayErrors = -1
        AppError.LastException = Nothing

        ' The wait cursor is cleared again in ButtonAbbruch_Click and in RunWorkerCompleted.
        Mouse.OverrideCursor = Cursors.Wait

        worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' The UI is returned at once without waiting for the worker; BenutzerAbbruch is read by DoWork
    ''' between steps and makes RunWorkerCompleted return without saving, and Start refuses to run
    ''' again while the worker is still busy.
    ''' </summary>
    Private Sub ButtonAbbruch_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAbbruch.Click

        Mouse.OverrideCursor = Nothing

        If (Not worker Is Nothing) Then
            worker.CancelAsync()
        End If
        StackPanelProgressBar.Visibility = Windows.Visibility.Collapsed
        DockPanelButtons.Visibility = Windows.Visibility.Visible

        DataGridProjektAnlagen.IsReadOnly = False

        BenutzerAbbruch = True
    End Sub

    ''' <summary>
    ''' Failures are returned rather than thrown: Nothing means success, a False result from
    ''' Projekt.AnlagenplanLaden becomes a new exception naming AnlageQuelle, and a thrown exception
    ''' is returned as is.
    ''' </summary>
    Private Function AnlagenplanLaden(ExportAnlage As clsProjektExportAnlage, Netz As clsNetz) As Exception
        Try
            ' AnlagenPlanLaden
            Dim Projekt As clsProjekt = ProjektExport.Projekt
            Me.Reloaded = True

            If Not Projekt.AnlagenplanLaden(ExportAnlage.Anlage.ProjektID, Netz, Projekt.DB) Then
                Return New Exception(String.Format(Anwendung.Translate("Fehler beim Laden des Projekts {0}"), ExportAnlage.AnlageQuelle))
            End If
            Return Nothing

        Catch ex As Exception
            Return ex
        End Try
    End Function


    ''' <summary>
    ''' worker_DoWork: Worker-Funktion, welche das Laden der Projekte übernimmt
    ''' </summary>
    Private Sub worker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles worker.DoWork
        ' Runs on the background thread; the first failing, cancelled or aborted installation ends
        ' the loop, so later rows are not exported.
        Try
            Dim iSchrittNr As Integer = 0
            Dim Netz As clsNetz
            Dim ErrorEx As Exception = Nothing

            With ProjektExport
                For Each ProjektAnlage In ProjektAnlagenListe
                    If ProjektAnlage.Aktiv = False Then Continue For

                    ' First of the two progress steps per installation, taken before the plan is
                    ' loaded.
                    IncProgressBar(ProjektAnlage.AnzahlElemente, iSchrittNr, ProjektAnlage.AnlageQuelle)


                    ' AnlagenPlanLaden
                    Netz = New clsNetz()

                    ProjektAnlage.Status = Anwendung.Translate("in Bearbeitung")
                    ' A load error is held in ErrorEx rather than ending the loop immediately, and
                    ' the write below is skipped while ErrorEx is set.
                    ErrorEx = AnlagenplanLaden(ProjektAnlage, Netz)

                    ' Bei der Elementzählung werden nicht funktionsfähige Baustromverteiler berücksichtigt, so daß es zu Übereinstimmungsfehlern der Zahlen kommt. 
                    ' Wenn möglich wird NUR die Anlege transformiert

                    If Netzeditor.clsBaustromverteilerTransformation.Transformation(Netz, False, ErrorEx) = False Then
                        ' A failed transformation stops all remaining installations.
                        ProjektAnlage.Status = Anwendung.Translate("Fehler")
                        Exit For
                    End If

                    ' The shutdown-condition check runs only for the ELEKTROmanager export type. A failure
                    ' stops all remaining installations.
                    If clsProjektExport.Def.Typ = enmXML_Typ.ELEKTROmanager Then
                        If AbschaltbedingungPruefen(Netz) = False Then
                            ProjektAnlage.Status = Anwendung.Translate("Fehler")
                            Exit For
                        End If
                    End If

                    'Export anwerfen
                    If ErrorEx Is Nothing AndAlso BenutzerAbbruch = False AndAlso worker.CancellationPending = False Then
                        ' Second progress step, taken only when the write is actually attempted.
                        IncProgressBar(ProjektAnlage.AnzahlElemente, iSchrittNr, ProjektAnlage.AnlageQuelle)

                        ErrorEx = .WriteAnlage(worker, ProjektAnlage, Netz)
                    End If

                    ' Checked after the write so that an abort during WriteAnlage marks this row
                    ' as cancelled instead of finished.
                    If worker.CancellationPending Or BenutzerAbbruch Then
                        ProjektAnlage.Status = Anwendung.Translate("Benutzerabbruch")
                        Exit For
                    End If

                    ' Any error from loading or writing marks the row and stops the loop; the
                    ' error goes to e.Result.
                    If IsNothing(ErrorEx) Then
                        ProjektAnlage.Status = Anwendung.Translate("Fertig")
                    Else
                        ProjektAnlage.Status = Anwendung.Translate("Fehler")
                        Exit For
                    End If

                Next

            End With

            ' Setting e.Cancel makes RunWorkerCompleted see Cancelled and return without saving.
            If worker.CancellationPending Then
                e.Cancel = True
                ErrorEx = New Exception(Anwendung.Translate("Benutzerabbruch"))
            End If

            ' Result is Nothing only when every active installation finished without error.
            e.Result = ErrorEx

        Catch Ex As Exception
            ' Unexpected exceptions are passed to RunWorkerCompleted through e.Result instead of
            ' escaping the worker thread.
            e.Result = Ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs only the "Abschaltbedingung" check on the loaded network. Any exception, and the reason
    ''' the check hands back, is reported and counted as a failed check.
    ''' </summary>
    Private Function AbschaltbedingungPruefen(Netz As clsNetz) As Boolean

        Try
            ' Every other local check is switched off so that only the shutdown condition is
            ' evaluated on this network.
            Dim PruefParam As New clsPruefParam
            PruefParam.PruefenLokal("Leiterzuordnung") = False
            PruefParam.PruefenLokal("StaffelungSchutzorgane") = False
            PruefParam.PruefenLokal("Spannungsfall") = False
            PruefParam.PruefenLokal("Ueberstromschutz") = False
            PruefParam.PruefenLokal("VerbraucherVersorgung") = False
            PruefParam.PruefenLokal("LastenVersorgung") = False
            PruefParam.PruefenLokal("Abschaltbedingung") = True
            PruefParam.PruefenLokal("LeiterzuordnungPole") = False
            PruefParam.PruefenLokal("LeiterzuordnungPoleEindeutig") = False
            PruefParam.PruefenLokal("Selektivitaet") = False
            PruefParam.PruefenLokal("Adernanzahl") = False
            Dim PruefErgebnisse As New clsPruefErgebnisse(PruefParam)

            Dim Projekt As clsProjekt = ProjektExport.Projekt

            Dim e As Exception = Nothing
            ' A passing check returns True; on failure the exception, if any, is reported, and a
            ' failure without an exception returns False silently.
            If PruefParam.Sonderpruefung(Netz, Projekt, PruefErgebnisse, e) Then Return True
            If e IsNot Nothing Then AppError.Message(e, False)
            Return False
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' IncProgressBar: Prozentbalken des Ladevorganges neu zeichnen
    ''' </summary>
    ''' <param name="Inc">increment</param>
    Private Sub IncProgressBar(Inc As Integer, ByRef SchrittNr As Integer, Anlage As String)

        ' SchrittNr is ByRef, so the counter held in DoWork accumulates across calls; the
        ' percentage is that counter over AnzahlGesamtschritte, e.g. 20 of 80 gives 25.
        SchrittNr += Inc
        worker.ReportProgress(CInt(100 * SchrittNr / AnzahlGesamtschritte), Anlage)

    End Sub

    ''' <summary>
    ''' Runs on the UI thread; UserState carries the installation's source name passed by
    ''' IncProgressBar.
    ''' </summary>
    Private Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles worker.ProgressChanged
        ImportProgressBar.Value = e.ProgressPercentage
        TextBlockProgress.Text = String.Format(Anwendung.Translate("Exportiere Anlage '{0}'"), CStr(e.UserState))
    End Sub

    Private Sub worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles worker.RunWorkerCompleted

        ' Restores the limit unconditionally, unlike Closed, since Start always saved it before
        ' running.
        AppError.MaxDisplayErrors = MaxDisplayErrors_alt

        Mouse.OverrideCursor = Nothing

        ' A cancelled or user-aborted run neither saves nor reports; ButtonAbbruch_Click has
        ' already restored the UI.
        If e.Cancelled Then Return
        If Me.BenutzerAbbruch Then Return

        Dim ErrorEx As Exception = CType(e.Result, Exception)

        ' If the worker returned no error, an error recorded by AppError during the run still
        ' blocks saving.
        If ErrorEx Is Nothing Then ErrorEx = AppError.LastException

        If IsNothing(ErrorEx) Then

            ImportProgressBar.Value = 100
            TextBlockProgress.Text = Anwendung.Translate("Speichern")
            ' The export file is written only here, after all active installations succeeded.
            ErrorEx = ProjektExport.Speichern()
            ' A failed save falls through to the error handling below.
            If ErrorEx Is Nothing Then
                TextBlockProgress.Text = Anwendung.Translate("Fertig")

                Anwendung.Hinweis(Anwendung.Translate("Ausgewählte Anlagen wurden erfolgreich exportiert!"), "", MessageBoxButton.OK, Nothing)
                Me.Close()
                Return
            End If
        End If

        ' Reached for worker errors and for a failed save; the error is shown and the dialog is
        ' made editable again for another attempt.
        AppError.Message(ErrorEx, False)

        StackPanelProgressBar.Visibility = Windows.Visibility.Collapsed
        DockPanelButtons.Visibility = Windows.Visibility.Visible

        DataGridProjektAnlagen.IsReadOnly = False
    End Sub

End Class
