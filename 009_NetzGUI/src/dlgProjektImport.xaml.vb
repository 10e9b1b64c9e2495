' A WPF dialog that lets the user choose which rows of an imported project's installations to
' bring into a new or the current project. It checks their target names, and can create the
' project through the CreateProjekt delegate and set its cover data. It loads the association
' table and then runs the import on a BackgroundWorker. Per-row status text and a progress bar
' report the run as it goes. RunWorkerCompleted restores the saved error display limit and the
' cursor. On success it calls RefreshProjekt and closes; on failure or cancel it returns the
' dialog to an editable state for another attempt.
Imports InstromKernel.Anwendung
Imports Netzeditor
Imports SyviNor

Public Class dlgProjektImport

#Region "Declarations"

    ''' <summary>
    ''' Start creates a new BackgroundWorker for each run, and because the field is WithEvents, the
    ''' Handles clauses below attach to whichever instance is assigned.
    ''' </summary>
    Private WithEvents worker As System.ComponentModel.BackgroundWorker

    ' Eventhandler/delegate
    Public Delegate Function delCreateProjekt(ByRef ProjektDateiName As String, dlgImport As dlgProjektImport, ZielDateiWaehlen As Boolean) As Netzeditor.clsProjekt
    ''' <summary>
    ''' Called from Start only when importing into a new project. It receives this dialog and
    ''' whether a target file should be chosen, and it returns Nothing if no project was created.
    ''' </summary>
    Private CreateProjekt As delCreateProjekt
    Public Delegate Sub delRefreshProjekt()
    ''' <summary>
    ''' Called once after a successful run, before the success message.
    ''' </summary>
    Private RefreshProjekt As delRefreshProjekt
    Private ProjektImport As Netzeditor.clsProjektImport
    ''' <summary>
    ''' Holds AppError.MaxDisplayErrors from before the run so it can be restored after the
    ''' temporary -1; it stays 0 until a run has started.
    ''' </summary>
    Private MaxDisplayErrors_alt As Integer
    Private DDS_Import As Boolean
    Private _gestartet As Boolean = False
    Private _ProjektAnlagenListe As System.Collections.ObjectModel.ObservableCollection(Of Netzeditor.clsProjektImportAnlage)
    ''' <summary>
    ''' ProjektID of the first installation saved in the last run; 0 means none has been saved yet.
    ''' </summary>
    Public AnlagenId_first As Integer = 0
    ''' <summary>
    ''' Set by the cancel button so RunWorkerCompleted skips both its result handling and its
    ''' messages.
    ''' </summary>
    Public BenutzerAbbruch As Boolean = False
    ''' <summary>
    ''' Sum of ImportWarnungen counts over all installations saved in the current run; it chooses
    ''' the success message wording.
    ''' </summary>
    Private AnzahlWarnungenGesamt As Integer

#End Region



#Region "Properties"

    Public Property gestartet As Boolean
        Get
            Return _gestartet
        End Get
        Set(value As Boolean)
            _gestartet = value
        End Set
    End Property

    Public Property ProjektAnlagenListe As System.Collections.ObjectModel.ObservableCollection(Of Netzeditor.clsProjektImportAnlage)
        Get
            Return _ProjektAnlagenListe
        End Get
        Set(value As System.Collections.ObjectModel.ObservableCollection(Of Netzeditor.clsProjektImportAnlage))
            _ProjektAnlagenListe = value
        End Set
    End Property

    ''' <summary>
    ''' Count of rows the user ticked; Start refuses to run when it is 0.
    ''' </summary>
    Private ReadOnly Property AnzahlAktiverAnlagen As Integer
        Get
            AnzahlAktiverAnlagen = 0
            For Each ProjektAnlage In ProjektAnlagenListe
                If ProjektAnlage.Aktiv Then
                    AnzahlAktiverAnlagen += 1
                End If
            Next
        End Get
    End Property

    ''' <summary>
    ''' Sum of AnzahlElemente over ticked rows only; it is the base of the progress scale.
    ''' </summary>
    Private ReadOnly Property AnzahlAktiverElemente As Integer
        Get
            AnzahlAktiverElemente = 0
            For Each ProjektAnlage In ProjektAnlagenListe
                If ProjektAnlage.Aktiv Then
                    AnzahlAktiverElemente += ProjektAnlage.AnzahlElemente
                End If
            Next
        End Get
    End Property

    ' Inc: Netzeditor.clsProjektImport.AddAnlage + Projekt.AnlagenplanSpeichernUnter 
    '      und Projekt.ImportProtokollSpeichern
    Private ReadOnly Property AnzahlGesamtschritte As Integer
        Get
            ' Each active row advances the counter twice by its element count, plus one extra
            ' step, so the last report stays just below 100. Example: rows with 10 and 30 elements
            ' give 81 steps, and the reports are 12, 25, 62 and 99 percent. With only empty rows
            ' the result is 1, so the division never hits zero.
            Return (2 * AnzahlAktiverElemente + 1)
        End Get
    End Property

#End Region


#Region "Funktions"

    ''' <summary>
    ''' Returns False after showing a message on the first problem found. It checks for an empty
    ''' target name on an active row, a target name used twice among active rows, or, when importing
    ''' into the current project, a name already used there. Comparison is case-sensitive
    ''' List.Contains.
    ''' </summary>
    Private Function PruefeAnlagenBezeichnung() As Boolean

        Dim Bezeichnung As List(Of String) = New List(Of String)
        'Pruefen, ob mehrere Anlagen angegeben wurden mit der selben Ziel_Bezeichnung (Strombelastbarkeit)
        For Each ProjektAnlage In ProjektAnlagenListe
            If ProjektAnlage.Aktiv Then
                If String.IsNullOrEmpty(ProjektAnlage.AnlageZiel) Then
                    Hinweis(String.Format(Translate("Die Bezeichnung der Anlage '{0}' ist nicht definiert."), ProjektAnlage.VerteilerEbene1), "", Windows.MessageBoxButton.OK, Nothing)
                    PruefeAnlagenBezeichnung = False
                    Exit Function
                ElseIf Bezeichnung.Contains(ProjektAnlage.AnlageZiel) Then
                    Hinweis(String.Format(Translate("Anlage mit der Bezeichnung '{0}' ist mehrfach vorhanden." &
                                                    " Bitte ändern Sie die Bezeichnung der Anlage."), ProjektAnlage.AnlageZiel), "", Windows.MessageBoxButton.OK, Nothing)
                    PruefeAnlagenBezeichnung = False
                    Exit Function
                Else
                    Bezeichnung.Add(ProjektAnlage.AnlageZiel)
                End If
            End If
        Next
        ' Only for an import into an already open project; a new project cannot clash with
        ' existing names.
        If Not ProjektImport.NeuesProjekt AndAlso ProjektImport.Projekt IsNot Nothing Then
            'Prüfen, ob die Anlagen des bestehenden Projekt sich unterscheiden
            Dim Anlagenliste As List(Of Netzeditor.clsAnlage) = New List(Of Netzeditor.clsAnlage)

            ' AnlagenListe fills the passed list and reports success; if it returns False,
            ' existing names are not checked and the import may proceed. Existing names are added
            ' to the same list, so a name repeated inside the current project also stops the
            ' check.
            If ProjektImport.Projekt.AnlagenListe(Anlagenliste, Netzeditor.clsAnlage.enmSortierNach.Bezeichnung) Then
                For Each Anlage In Anlagenliste
                    If Bezeichnung.Contains(Anlage.Bezeichnung) Then
                        Hinweis(String.Format(Translate("Anlage mit der Bezeichnung '{0}' ist im aktuellen Projekt bereits vorhanden." &
                                                        " Bitte ändern Sie die Bezeichnung der Anlage."), Anlage.Bezeichnung), "", Windows.MessageBoxButton.OK, Nothing)
                        PruefeAnlagenBezeichnung = False
                        Exit Function
                    Else
                        Bezeichnung.Add(Anlage.Bezeichnung)
                    End If
                Next
            End If
        End If

        PruefeAnlagenBezeichnung = True

    End Function

#End Region

#Region "Events"

    Public Sub New(ProjektImport As Netzeditor.clsProjektImport,
                   ProjektAnlagenListe As System.Collections.ObjectModel.ObservableCollection(Of Netzeditor.clsProjektImportAnlage),
                   CreateProjekt As delCreateProjekt,
                   RefreshProjekt As delRefreshProjekt,
                   DDS_Import As Boolean)


        ' Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Me.ProjektAnlagenListe = ProjektAnlagenListe
        Me.ProjektImport = ProjektImport
        Me.CreateProjekt = CreateProjekt
        Me.RefreshProjekt = RefreshProjekt
        Me.DDS_Import = DDS_Import

        ' With a single row there is nothing to choose, so it is ticked and the selection group is
        ' hidden.
        If ProjektAnlagenListe.Count = 1 Then
            ProjektAnlagenListe(0).Aktiv = True
            Me.GroupBoxImportieren.Visibility = Windows.Visibility.Hidden
        Else
            Me.GroupBoxImportieren.Visibility = Windows.Visibility.Visible
        End If
        ' A DDS import always targets a new project: the target choice is hidden here, and
        ' Window_Loaded later disables the current-project option.
        If DDS_Import Then
            Me.GroupBoxAnlagenImportieren.Visibility = Windows.Visibility.Hidden

            ' DDS_Import wird immer in das aktuelle Projekt importiert.
            ' Die Zuordnung der einzelnen Anlagen findet über die ProjektImportAnlage.ProjektId statt
            ProjektImport.NeuesProjekt = True
        End If

        Me.DataGridProjektAnlagen.ItemsSource = ProjektAnlagenListe
        ' Rows come only from the caller's list; the grid must not add empty ones.
        Me.DataGridProjektAnlagen.CanUserAddRows = False

    End Sub

    Private Sub dlgProjektImport_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed
        ' Restores the error limit if the window closes while a run is active; RunWorkerCompleted
        ' does the same on normal completion. A saved value of 0 or less is not restored here.
        If MaxDisplayErrors_alt > 0 Then AppError.MaxDisplayErrors = MaxDisplayErrors_alt
        If worker IsNot Nothing Then
            ' Asks a running import to stop. DoWork checks CancellationPending only between
            ' installations and after saving, so the current step still finishes.
            If worker.IsBusy Then worker.CancelAsync()
        End If
    End Sub

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ButtonStart.Content = Translate("Start")
        Me.ButtonClose.Content = Translate("Schließen")
        ButtonAlle.Content = Translate("Alle")
        ButtonKeine.Content = Translate("Keine")

        Me.Title = Translate(clsProjektImport.Def.MeineBezeichnung & " " & Translate("Import"))
        ' Headers are set by position, so these indices must match the column order defined in the
        ' XAML.
        DataGridProjektAnlagen.Columns(0).Header = clsProjektImport.Def.Bezeichnung_Projekt
        DataGridProjektAnlagen.Columns(1).Header = clsProjektImport.Def.Bezeichnung_Anlage
        DataGridProjektAnlagen.Columns(2).Header = Translate("Elemente")
        DataGridProjektAnlagen.Columns(3).Header = Translate("importieren")
        DataGridProjektAnlagen.Columns(4).Header = Translate("Anlage") & " (" & Translate("Ziel") & ")"
        DataGridProjektAnlagen.Columns(5).Header = Translate("Status")
        GroupBoxImportieren.Header = Translate("importieren")
        GroupBoxAnlagenImportieren.Header = Translate("Anlagen importieren in")
        RadioButtonNeuesProjekt.Content = Translate("ein neues Projekt")
        RadioButtonAktuelleProjekt.Content = Translate("das aktuelle Projekt")

        'Aktuelles Projekt ist bereits geöffnet. Kundenanlage wird zum Aktuelle Projekt hinzugefügt
        If ProjektImport.Projekt IsNot Nothing AndAlso Not Me.DDS_Import Then
            RadioButtonAktuelleProjekt.IsChecked = True
        Else
            RadioButtonNeuesProjekt.IsChecked = True
            RadioButtonAktuelleProjekt.IsEnabled = False
        End If

    End Sub

    Private Sub ButtonClose_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rows with zero elements are left unchanged, since there would be nothing to import from
    ''' them.
    ''' </summary>
    Private Sub ButtonAlle_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonAlle.Click
        For Each ProjektAnlage In ProjektAnlagenListe
            If ProjektAnlage.AnzahlElemente > 0 Then
                ProjektAnlage.Aktiv = True
            End If
        Next
    End Sub

    Private Sub ButtonKeine_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonKeine.Click
        For Each Projektanlage In ProjektAnlagenListe
            Projektanlage.Aktiv = False
        Next
    End Sub

    Private Sub ButtonStart_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonStart.Click

        ' A previous run that is still stopping must finish before a new one can start.
        If worker IsNot Nothing AndAlso worker.IsBusy Then Exit Sub

        ' At least one active row is required, which also guarantees that KundenProjektListe
        ' returns at least one entry below.
        If AnzahlAktiverAnlagen = 0 Then
            Hinweis(Translate("Es wurden noch keine Anlagen ausgewählt!"), "", Windows.MessageBoxButton.OK, Nothing)
            Exit Sub
        End If
        ' Copied from the radio button on every start so the name check and the branch below
        ' follow the current choice.
        Me.ProjektImport.NeuesProjekt = RadioButtonNeuesProjekt.IsChecked.Value

        If PruefeAnlagenBezeichnung() Then

            Dim ProjektVorhanden As Boolean = True

            For Each ProjektAnlage In ProjektAnlagenListe
                ProjektAnlage.Status = ""
            Next

            ' When the box is unchecked, -1 is handed to the import instead of the entered length.
            If Me.CheckBoxLeitungLen.IsChecked Then
                ProjektImport.DefaultLeitungLaenge = Me.LaengePhyNumUpDown.Value
            Else
                ProjektImport.DefaultLeitungLaenge = -1
            End If

            Me.DataGridProjektAnlagen.IsReadOnly = True
            Me.BenutzerAbbruch = False
            ' Cancel stays disabled through the synchronous preparation and is enabled only once
            ' the worker exists.
            Me.ButtonAbbruch.IsEnabled = False
            Me.ImportProgressBar.Value = 0
            Me.ImportProgressBar.Minimum = 0
            Me.ImportProgressBar.Maximum = 100
            Me.StackPanelProgressBar.Visibility = Windows.Visibility.Visible
            Me.DockPanelButtons.Visibility = Windows.Visibility.Hidden ' gleiche Position

            If ProjektImport.NeuesProjekt Then

                Me.TextBlockProgress.Text = Translate("Erstelle ein neues Projekt")
                ' Target name is the source file name with clsProjektImport.Def.Extension replaced
                ' by ".mdb", and the folder removed. It is ByRef, so CreateProjekt may change it.
                Dim ProjektName As String = Replace(System.IO.Path.GetFileName(ProjektImport.DateinameQuelle), clsProjektImport.Def.Extension, ".mdb")
                ProjektImport.Projekt = CreateProjekt(ProjektName, Me, Not DDS_Import)
                ' Continues only if a project was created and this window is still loaded, since
                ' CreateProjekt receives this dialog and may run its own UI.
                ProjektVorhanden = (ProjektImport.Projekt IsNot Nothing) AndAlso Me.IsLoaded
                If ProjektVorhanden Then

                    Dim ProjektAuswahlliste As System.Collections.ObjectModel.ObservableCollection(Of Netzeditor.clsProjektImportAnlage) = KundenProjektListe()
                    Dim ProjektAnlage As Netzeditor.clsProjektImportAnlage

                    ' When the active rows come from several customer/project pairs, the user
                    ' picks one in a sub-dialog. Cancelling that sub-dialog restores the buttons
                    ' and editable grid, then stops.
                    If ProjektAuswahlliste.Count > 1 Then
                        Dim dlg As dlgKundeProjektAuswahl
                        dlg = New dlgKundeProjektAuswahl(ProjektAuswahlliste)
                        dlg.Owner = Me
                        If dlg.ShowDialog Then

                            ProjektAnlage = dlg.ProjektImportAnlage
                        Else
                            'Zurücksetzen für weitere Importschritte
                            Me.StackPanelProgressBar.Visibility = Windows.Visibility.Hidden
                            Me.DockPanelButtons.Visibility = Windows.Visibility.Visible
                            Me.DataGridProjektAnlagen.IsReadOnly = False
                            Exit Sub
                        End If
                    Else
                        ProjektAnlage = KundenProjektListe()(0)
                    End If
                    ' The chosen row, or the only pair's first row, is handed to DeckblattSetzen.
                    ProjektImport.DeckblattSetzen(ProjektAnlage)

                End If
            End If


            Me.TextBlockProgress.Text = String.Format(Translate("Lese Zuordnungstabelle"))
            ' A missing project or a failed LoadAssociations ends the start here and puts the
            ' dialog back into its editable state without starting the worker.
            If Not ProjektVorhanden OrElse Not ProjektImport.LoadAssociations Then
                'Zurücksetzen für weitere Importschritte
                Me.StackPanelProgressBar.Visibility = Windows.Visibility.Hidden
                Me.DockPanelButtons.Visibility = Windows.Visibility.Visible
                Me.DataGridProjektAnlagen.IsReadOnly = False
                Exit Sub
            End If

            ' Worker einrichten
            worker = New System.ComponentModel.BackgroundWorker
            worker.WorkerReportsProgress = True
            worker.WorkerSupportsCancellation = True
            Me.ButtonAbbruch.IsEnabled = True
            ' Error display is switched to -1 for the run; RunWorkerCompleted and the Closed
            ' handler restore the saved value.
            MaxDisplayErrors_alt = AppError.MaxDisplayErrors
            AppError.MaxDisplayErrors = -1
            ' Cleared so RunWorkerCompleted can tell whether an error was recorded through
            ' AppError during this run.
            AppError.LastException = Nothing
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
            gestartet = True 'sonst startet das Fenster wieder

            worker.RunWorkerAsync()

        End If
    End Sub

    ''' <summary>
    ''' Collects one row per distinct Kunden_id/Projekt_id pair among active rows, keeping the first
    ''' row seen for each pair in list order. Example: active rows with pairs (1,5), (1,5), (2,5)
    ''' give two entries.
    ''' </summary>
    Private Function KundenProjektListe() As System.Collections.ObjectModel.ObservableCollection(Of Netzeditor.clsProjektImportAnlage)

        KundenProjektListe = New System.Collections.ObjectModel.ObservableCollection(Of Netzeditor.clsProjektImportAnlage)
        Dim ProjektBereitsAufgeführt As Boolean
        For Each ProjektAnlage In ProjektAnlagenListe
            If ProjektAnlage.Aktiv Then
                If KundenProjektListe.Count = 0 Then
                    KundenProjektListe.Add(ProjektAnlage)
                Else
                    ' Starts True and is cleared when a matching pair is found, so the row is
                    ' added only when no match exists.
                    ProjektBereitsAufgeführt = True
                    For i = 0 To KundenProjektListe.Count - 1
                        If ProjektAnlage.Kunden_id = KundenProjektListe(i).Kunden_id AndAlso
                           ProjektAnlage.Projekt_id = KundenProjektListe(i).Projekt_id Then
                            ProjektBereitsAufgeführt = False
                            Exit For
                        End If
                    Next
                    If ProjektBereitsAufgeführt Then KundenProjektListe.Add(ProjektAnlage)
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Restores the UI at once instead of waiting for the worker. BenutzerAbbruch makes
    ''' RunWorkerCompleted skip its messages even if the worker had already finished.
    ''' </summary>
    Private Sub ButtonAbbruch_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonAbbruch.Click
        System.Windows.Input.Mouse.OverrideCursor = Nothing
        If worker IsNot Nothing Then worker.CancelAsync()
        Me.StackPanelProgressBar.Visibility = Windows.Visibility.Hidden
        Me.DockPanelButtons.Visibility = Windows.Visibility.Visible
        Me.DataGridProjektAnlagen.IsReadOnly = False
        BenutzerAbbruch = True
    End Sub


    ''' <summary>
    ''' Runs on the worker thread and imports active rows in list order. Each row is added to a
    ''' fresh network, saved, counted for warnings and logged. A failing or cancelled row stops the
    ''' loop, and later rows keep an empty status. The Exception placed in e.Result, or Nothing, is
    ''' what RunWorkerCompleted evaluates.
    ''' </summary>
    Private Sub worker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles worker.DoWork

        Dim SchrittNr As Integer
        Dim ex As Exception = Nothing

        Try
            'Für Me.ProjektImport
            SchrittNr = 0
            AnzahlWarnungenGesamt = 0
            Dim BearbeiteImport As Netzeditor.clsProjektImport
            ' Alle Elemente der auf relevant gesetzten Anlagen
            AnlagenId_first = 0
            BearbeiteImport = Me.ProjektImport
            For Each ProjektAnlage In ProjektAnlagenListe

                If ProjektAnlage.Aktiv Then
                    ' First of the two progress steps per row, reported before AddAnlage runs.
                    Me.IncProgressBar(ProjektAnlage.AnzahlElemente, SchrittNr, ProjektAnlage.AnlageZiel)

                    BearbeiteImport.Netz = New Netzeditor.clsNetz
                    ' AddAnlage reports failure by returning an Exception rather than throwing;
                    ' Nothing means the row was read.
                    ex = BearbeiteImport.AddAnlage(worker, ProjektAnlage, BearbeiteImport.Netz)

                    If ex Is Nothing Then
                        ' A cancel during AddAnlage leaves the row unsaved.
                        If worker.CancellationPending Then
                            ProjektAnlage.Status = Translate("Benutzerabbruch")
                            Exit For
                        Else
                            ' Second progress step, reported before saving.
                            Me.IncProgressBar(ProjektAnlage.AnzahlElemente, SchrittNr, ProjektAnlage.AnlageZiel)
                            ProjektAnlage.Status = Translate("Speichern")
                            Dim AnzahlFehler As Integer = 0
                            If BearbeiteImport.Projekt.AnlagenplanSpeichernUnter(BearbeiteImport.Projekt.Anlage,
                                                                                 BearbeiteImport.Netz, False) Then
                                If BearbeiteImport.Projekt.Anlage.ImportWarnungen IsNot Nothing Then
                                    AnzahlFehler = BearbeiteImport.Projekt.Anlage.ImportWarnungen.Count
                                    AnzahlWarnungenGesamt += AnzahlFehler
                                End If
                                'Zuordnungsdatensätze speichern
                                ' _Anlage_id_first speichern, damit später auch ohne eine Projektimportzuordnungsdatei
                                ' Anlagen aktualisiert sind, im Projektzustand speichern 
                                If AnlagenId_first = 0 Then AnlagenId_first = BearbeiteImport.Projekt.Anlage.ProjektID
                                BearbeiteImport.Projekt.ImportProtokollSpeichern(BearbeiteImport.Projekt.Anlage)
                                If worker.CancellationPending Then
                                    ProjektAnlage.Status = Translate("Benutzerabbruch")
                                    Exit For
                                End If
                            Else
                                ProjektAnlage.Status = Translate("Fehler")
                                ' A failed save becomes the run's result so RunWorkerCompleted
                                ' shows it and keeps the dialog open.
                                ex = New Exception(String.Format(Translate("Die Anlage '{0}' konnte nicht gespeichert werden."), ProjektAnlage.AnlageZiel))
                                Exit For
                            End If
                            If AnzahlFehler = 0 Then
                                ProjektAnlage.Status = Translate("Fertig")
                            Else
                                ProjektAnlage.Status = String.Format(Translate("{0} Warnungen"), CStr(AnzahlFehler))
                            End If
                        End If
                    Else
                        If worker.CancellationPending Then
                            ProjektAnlage.Status = Translate("Benutzerabbruch")
                        Else
                            ProjektAnlage.Status = Translate("Fehler")
                        End If

                        Exit For
                    End If

                End If
            Next
            BearbeiteImport = Nothing
    
            ' Überprüfen Sie, ob ein Abbruch gefordert wurde und setzen Sie
            ' gegebenenfalls e.Cancel auf True.
            If (worker.CancellationPending = True) Then
                e.Cancel = True
                ex = New Exception(Translate("Benutzerabbruch"))
            End If
            ' Berichten Sie das Ergebnis des 
            ' Hintergrundvorgangs bei der Vorgangsverarbeitung
            ' des Events: 
            e.Result = ex
        Catch ex1 As Exception
            ' Any unexpected exception is returned as the result, so the UI-thread handler reports
            ' it like the other failures.
            e.Result = ex1
        End Try

    End Sub

    ''' <summary>
    ''' Adds Inc to the caller's running step count and reports the percentage of
    ''' AnzahlGesamtschritte; CInt rounds. The row's target name travels as UserState for the status
    ''' text.
    ''' </summary>
    Private Sub IncProgressBar(ByVal Inc As Integer, ByRef SchrittNr As Integer, ByVal Anlage As String)

        SchrittNr += Inc
        worker.ReportProgress(CInt(100 * SchrittNr / AnzahlGesamtschritte), Anlage)

    End Sub
    Private Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) _
        Handles worker.ProgressChanged

        ImportProgressBar.Value = e.ProgressPercentage
        TextBlockProgress.Text = String.Format(Translate("Importiere Anlage '{0}'"), CStr(e.UserState))

    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork. It restores the error limit and cursor first, so this
    ''' also happens on cancel.
    ''' </summary>
    Private Sub worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
        Handles worker.RunWorkerCompleted

        AppError.MaxDisplayErrors = MaxDisplayErrors_alt
        System.Windows.Input.Mouse.OverrideCursor = Nothing
        If e.Cancelled OrElse BenutzerAbbruch Then GoTo Ende
        Dim ex As Exception = CType(e.Result, Exception)
        ' An error recorded in AppError during the run counts as a failure even when DoWork
        ' returned no exception.
        If ex Is Nothing AndAlso AppError.LastException IsNot Nothing Then ex = AppError.LastException

        If ex Is Nothing Then

            TextBlockProgress.Text = Translate("Speichern")
            ' Refresh runs before the success message, and the dialog closes only after it.
            RefreshProjekt()

            ImportProgressBar.Value = 100
            TextBlockProgress.Text = Translate("Fertig")
            If Me.AnzahlWarnungenGesamt = 0 Then
                Hinweis(Translate("Ausgewählte Anlagen wurden erfolgreich importiert!"),
                        Translate("Hinweis") & ":" & vbCrLf &
                            Translate("Sie können die Hinweise zu einer Anlage im Menü 'Anlagen -> Info' über 'Import-Protokoll' ansehen!"),
                        Windows.MessageBoxButton.OK, Nothing)
            Else
                Hinweis(String.Format(Translate("Ausgewählte Anlagen wurden mit {0} Warnungen erfolgreich importiert!"), CStr(Me.AnzahlWarnungenGesamt)),
                        Translate("Hinweis") & ":" & vbCrLf &
                            Translate("Sie können die Warnungen und Hinweise zu einer Anlage im Menü 'Anlagen -> Info' über 'Import-Protokoll' ansehen!"),
                        Windows.MessageBoxButton.OK, Nothing)
            End If

            Me.Close()
        Else
            AppError.Message(ex, False)
            Me.StackPanelProgressBar.Visibility = Windows.Visibility.Hidden
            Me.DockPanelButtons.Visibility = Windows.Visibility.Visible
            ' On failure the dialog stays open with the grid editable, so names or selections can
            ' be changed and Start pressed again.
            Me.DataGridProjektAnlagen.IsReadOnly = False
        End If

Ende:
        Exit Sub

    End Sub


    ''' <summary>
    ''' Only toggles visibility; Start reads IsChecked to decide whether the entered length is used.
    ''' </summary>
    Private Sub CheckBoxLeitungLen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxLeitungLen.Click
        If Me.CheckBoxLeitungLen.IsChecked Then
            Me.LaengePhyNumUpDown.Visibility = Windows.Visibility.Visible
        Else
            Me.LaengePhyNumUpDown.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

#End Region

End Class
