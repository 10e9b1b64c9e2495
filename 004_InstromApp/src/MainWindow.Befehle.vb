' Partial MainWindow code that turns menu, toolbar and editor mouse events into work on the open
' plant. Saving, loading and importing go through _projektVerwaltung, distribution plans go
' through the VerteilerplanManager singleton, and checks and calculations go through
' pruefParameter. The window's EditorModus and the net's ButtonStatus (bearbeiten, Pruefung,
' Berechnung) decide which toggles act, and ResetToEditModus is the shared way back that clears
' both. Long actions set a wait cursor through Mouse.OverrideCursor, and a Finally block clears it
' again on every exit path.
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Baml2006
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Windows.Documents
Imports System.Windows.Input
Imports Netzeditor
Imports SyviNor
Imports InstromKernel
Imports Verteilerplaene

Imports Verteilerplan = Verteilerplaene.Verteilerplan

Partial Public Class MainWindow
    Inherits Window

    Private Sub AnlagenplanNeu()
        ' A new plant replaces the loaded one, so darfAnlagenplanEntladen must agree first. The
        ' editor is then reset before Update and the title refresh, so neither shows the old net.
        If (darfAnlagenplanEntladen()) Then
            _projektVerwaltung.ErzeugeNeueAnlage()
            EditorCustomControl.Reset()
            Update()
            SetWindowTitel()
        End If
    End Sub

    Private Sub AnlagenplanSpeichern()
        Try
            ' While a backup file is loaded, the project is first saved under a new name. If that
            ' dialog is cancelled, nothing is saved and the title stays as it was.
            If _projektVerwaltung.IstBackupFileGeladen Then
                If Not ProjektSpeichernUnter(False) Then
                    Exit Sub
                End If
                SetWindowTitel()
            End If

            Dim anlage As clsAnlage = _projektVerwaltung.Projekt.Anlage

            ' A plant that has never been saved needs its info entered first. It is stored with
            ' the True flag and the plant object from the dialog. A known plant is saved in place
            ' with False and Nothing.
            If (_projektVerwaltung.Projekt.Anlage.IstNeu) Then
                Dim wndAnlagenInfo As New AnlagenInfoWindow(_projektVerwaltung, anlage, False)
                wndAnlagenInfo.Owner = Me
                ' Cancelling the info dialog saves nothing.
                If Not wndAnlagenInfo.ShowDialog().GetValueOrDefault Then Exit Sub
                anlage = wndAnlagenInfo.Anlage

                ' The wait cursor is set only after the dialog has closed, so the dialog itself
                ' never shows it.
                Mouse.OverrideCursor = Cursors.Wait
                _projektVerwaltung.AnlagenplanSpeichern(True, anlage)
            Else
                Mouse.OverrideCursor = Cursors.Wait
                _projektVerwaltung.AnlagenplanSpeichern(False, Nothing)
            End If


            ' The Finally below also runs after an Exit Sub inside the Try, so a cancelled save
            ' still clears the cursor.
            Update()
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Sub AnlagenplanSpeichernUnter()
        If _projektVerwaltung.IstBackupFileGeladen Then
            If Not ProjektSpeichernUnter(False) Then Exit Sub
            SetWindowTitel()
        End If

        Try
            Dim anlage As clsAnlage = _projektVerwaltung.Projekt.Anlage
            ' Unlike AnlagenplanSpeichern, the info dialog is shown here for every plant, so an
            ' existing plant can be stored again with new data.
            Dim wndAnlagenInfo As New AnlagenInfoWindow(_projektVerwaltung, anlage, False)
            wndAnlagenInfo.Owner = Me
            wndAnlagenInfo.ShowDialog()

            ' Only an explicit OK saves. A Nothing or False result skips saving, but Update still
            ' runs.
            If wndAnlagenInfo.DialogResult.HasValue Then
                If wndAnlagenInfo.DialogResult.Value Then
                    anlage = wndAnlagenInfo.Anlage

                    Mouse.OverrideCursor = Cursors.Wait
                    _projektVerwaltung.AnlagenplanSpeichern(True, anlage)
                End If
            End If

            Update()
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Sub AnlagenplanImport()
        Dim ofd As Microsoft.Win32.OpenFileDialog
        Dim projektDB As clsDatabase = Nothing
        Dim benoetigteUpdates As Boolean
        Dim anlageImportieren As clsAnlage

        Try 'App Error
            ofd = New Microsoft.Win32.OpenFileDialog
            Call AnlagenImport.OeffnenDialogInitialisieren(ofd)

            ' Import flow: pick a file, refuse the file that is already open, check the file's
            ' version, open it as a database, let the user pick a plant, load that plant from the
            ' foreign database, then store it in the current project as a new plant.
            If Not (ofd.ShowDialog(Me).GetValueOrDefault) Then Exit Sub
            If (ofd.FileName = _projektVerwaltung.ProjektDateiname) Then
                Anwendung.Hinweis(Anwendung.Translate("Diese Projektdatei ist bereits geöffnet!"))
                Exit Sub
            End If

            'Projekt-Datei auf Aktualität prüfen
            If (Not clsProjektDB.Pruefen(ofd.FileName, benoetigteUpdates)) Then
                Exit Sub
            End If

            projektDB = New clsDatabase
            ' The file is opened with the application's group file and credentials. If it fails to
            ' open, the import ends, and the outer Finally still closes the database object.
            If Not projektDB.Open(ofd.FileName, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort) Then Exit Sub

            Dim ai As New AnlagenImport(projektDB, _projektVerwaltung)
            ' The dialog's result is ignored. Only ZuImportierendeAnlage counts, and Nothing there
            ' means the user picked no plant.
            ai.ShowDialog()

            anlageImportieren = ai.ZuImportierendeAnlage
            If anlageImportieren Is Nothing Then Exit Sub

            ' The plant is loaded from the imported database by its ProjektID, not from the
            ' current project. The following save with True then stores it as a new plant.
            If Not _projektVerwaltung.AnlagenplanLaden(anlageImportieren.ProjektID, projektDB) Then Exit Sub

            Try
                Mouse.OverrideCursor = Cursors.Wait

                If _projektVerwaltung.AnlagenplanSpeichern(True, anlageImportieren) Then
                    Update()
                    ' The cursor is cleared before the message box, so the confirmation isn't
                    ' shown under a wait cursor. The inner Finally clears it again when the save
                    ' fails or throws.
                    Mouse.OverrideCursor = Nothing
                    Anwendung.Hinweis(String.Format(Anwendung.Translate("Anlage '{0}' wurde importiert", Nothing), anlageImportieren.Bezeichnung))
                End If
            Finally
                Mouse.OverrideCursor = Nothing
            End Try


        Catch ex As Exception
            ' Any exception in the import, including one from the inner block, is shown here and
            ' not passed on.
            AppError.Message(ex)
        Finally
            ' This runs on every path once the database object exists, including the early Exit
            ' Sub returns after it was created.
            If Not projektDB Is Nothing Then projektDB.Close()
        End Try
    End Sub

    Private Sub AnlagenVerwaltung()
        Dim anlagenliste As List(Of clsAnlage)

        anlagenliste = _projektVerwaltung.AnlagenNachBezeichnung
        Dim wndAnlagen As New AnlagenWindow(anlagenliste, _projektVerwaltung)
        wndAnlagen.Owner = Me
        ' The management dialog is modal. Everything below runs only after it closes, because
        ' plants may have been added, renamed or deleted in it.
        wndAnlagen.ShowDialog()

        Try
            Mouse.OverrideCursor = Cursors.Wait

            anlagenliste = _projektVerwaltung.AnlagenNachBezeichnung

            ' A plant chosen for opening replaces the current plan, so darfAnlagenplanEntladen is
            ' asked first. Refusing skips the load and Update, while the Finally still clears the
            ' cursor.
            If Not wndAnlagen.ZuOeffnendeAnlage Is Nothing Then
                If Not darfAnlagenplanEntladen() Then Exit Sub
                _projektVerwaltung.AnlagenplanLaden(wndAnlagen.ZuOeffnendeAnlage.ProjektID)
            End If

            Update()
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Sub ProjektVerwaltung_AnlagenplanLoaded()
        ' After a plan has loaded, the editor gets the new net before the mode reset. The reset
        ' works on EditorCustomControl.Net, so the order matters: otherwise the reset would touch
        ' the previous net.
        EditorCustomControl.Net = _projektVerwaltung.Netz

        OnEditiermodusAktivieren()
    End Sub

    ''' <summary>
    ''' Öffnet die Verwaltung der Verteilerpläne.
    ''' </summary>
    Private Sub MenuVerteilerplanVerwaltung_Click(ByVal sender As Object, e As System.Windows.RoutedEventArgs) Handles MenuVerteilerplanVerwaltung.Click
        Verteilerplaene.VerteilerplanManager.Instance.Verwalten(Me)
    End Sub
    ''' <summary>
    ''' aktivieren wir den ausgewählten Verteilerplan
    ''' </summary>
    Private Sub MenuVerteilerplan_PlanLaden_Click(ByVal sender As Object, e As System.Windows.RoutedEventArgs)

        ' UpdateVerteilerplanMenu stores the plan in the item's Tag, so the sender's Tag is the
        ' plan to select. The menu and drawing refresh in VerteilerplanManagerChanged when the
        ' manager reports SelectedPlan.
        Dim menue As MenuItem = sender
        Dim Plan As Verteilerplan = menue.Tag

        Verteilerplaene.VerteilerplanManager.Instance.SelectedPlan = Plan

    End Sub
    ''' <summary>Dokumente für die Gesamte Anlage drucken</summary>
    Private Sub MenuDokumenteGesamteAnlage_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuDokumenteGesamteAnlage.Click
        ' The three document handlers open the same configuration dialog. They differ only in the
        ' selection type: the whole plant, the active area, or all areas.
        Call Formularwesen.KonfigurationsListe.StandardDialog(clsDef.enmDokumentAuswahltyp.Gesamt, _projektVerwaltung.Projekt, _projektVerwaltung.Netz)
    End Sub

    ''' <summary>Dokumente für den aktiven Bereich drucken</summary>
    Private Sub MenuDokumenteAktiverBereich_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuDokumenteAktiverBereich.Click
        Call Formularwesen.KonfigurationsListe.StandardDialog(clsDef.enmDokumentAuswahltyp.Aktiv, _projektVerwaltung.Projekt, _projektVerwaltung.Netz)
    End Sub

    ''' <summary>Dokumente für alle Bereiche drucken</summary>
    Private Sub MenuDokumenteAllebereiche_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuDokumenteAlleBereiche.Click
        Call Formularwesen.KonfigurationsListe.StandardDialog(clsDef.enmDokumentAuswahltyp.Alle, _projektVerwaltung.Projekt, _projektVerwaltung.Netz)
    End Sub

    Private Sub MenuDokumente_SubmenuOpened(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuDokumente.SubmenuOpened
        ' Update runs each time the submenu opens, so its items reflect the current project state
        ' before the user sees them.
        Update()
    End Sub

    Private Sub MenuExtrasStrombelastbarkeit_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuExtrasStrombelastbarkeit.Click
        Try
            If (Anwendung.IstBasisversion) Then
                Anwendung.HinweisBasisversion()
            Else
                ' The VDE 298 setting defaults to vor_Inkrafttreten. Each link is checked for
                ' Nothing, so the tool also opens with no project, net or plant. In that case it
                ' calculates with the default instead of the plant's setting.
                Dim VDE_298 As Kabel.enmVDE_298 = Kabel.enmVDE_298.vor_Inkrafttreten

                If (Not _projektVerwaltung Is Nothing) Then
                    If (Not _projektVerwaltung.Netz Is Nothing) Then
                        If (Not _projektVerwaltung.Netz.Anlage Is Nothing) Then
                            VDE_298 = _projektVerwaltung.Netz.Anlage.VDE_298
                        End If
                    End If
                End If

                Dim wndStb As New Strombelastbarkeit.StrombelastbarkeitWindow

                wndStb.Owner = Me
                wndStb.Berechnungsdaten.VDE_298 = VDE_298

                wndStb.ShowDialog()
            End If
        Catch ex As Exception
            AppError.Message(ex)
        End Try
    End Sub


    Private Sub MenuExtrasSchutzmassnahmen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuExtrasSchutzmassnahmen.Click
        Try
            If (Anwendung.IstBasisversion) Then
                Anwendung.HinweisBasisversion()
            Else
                Dim wndSchutzmassnahmen As New Schutzmassnahmen.MainWindow()
                wndSchutzmassnahmen.Owner = Me
                wndSchutzmassnahmen.ShowDialog()
            End If
        Catch ex As Exception
            AppError.Message(ex)
        End Try
    End Sub


    Private Sub MenuExtrasSpannungsfall_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuExtrasSpannungsfall.Click
        Try
            If (Anwendung.IstBasisversion) Then
                Anwendung.HinweisBasisversion()
            Else
                Dim wndSpannungsfall As New Spannungsfall.MainWindow()
                wndSpannungsfall.Owner = Me
                wndSpannungsfall.ShowDialog()
            End If
        Catch ex As Exception
            AppError.Message(ex)
        End Try
    End Sub

    Private Sub MenuEinstellungen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuEinstellungen.Click
        Try
            Dim wndEinstellungen As New Netz_GUI.dlgEinstellungen()

            wndEinstellungen.Owner = Me
            ' The net is redrawn only after the dialog closed with OK and a project is loaded,
            ' because without a project there is no net to redraw.
            If (wndEinstellungen.ShowDialog().Value) Then
                If IstProjektGeladen Then
                    EditorCustomControl.Net.NetzBefehle.EventNetzNeuzeichnen()
                End If
            End If

        Catch ex As Exception
            AppError.Message(ex)
        End Try
    End Sub


    Private Sub MenuZoom_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuZoomFenstergroesse.Click, MenuZoomFensterbreite.Click, MenuZoomFensterhoehe.Click, MenuZoomVergroessern.Click, MenuZoomVerkleinern.Click, MenuZoom50.Click, MenuZoom75.Click, MenuZoom100.Click, MenuZoom150.Click, MenuZoom200.Click, MenuZoom300.Click

        Try
            Dim _zoomValue As Double = 100.0

            ' Each zoom menu item carries a number in its Tag. Positive values are percentages,
            ' and 0 through -4 select the fit and step modes below. A Tag that doesn't parse
            ' leaves 0 in _zoomValue, because TryParse sets its output to 0 on failure, so it acts
            ' as best fit.
            Double.TryParse(DirectCast(sender, MenuItem).Tag.ToString(), _zoomValue)

            If _zoomValue > 0 Then
                ' A percentage maps to half that factor. For example, Tag 100 gives 100/100*0.5 =
                ' 0.5, and Tag 200 gives 1.0.
                _zoomValue = _zoomValue / 100 * 0.5
                EditorCustomControl.Zoom = _zoomValue
            Else
                'Platz der EditorCustomControl
                Dim _editorSize As Double = EditorControl.ActualWidth
                ' Each fit ratio compares the visible size with the net's physical size plus a
                ' 50-unit margin. For example, an ActualWidth of 1000 and a physical width of 950
                ' give 1000/(950+50) = 1.0.
                Dim _w As Double = _editorSize / (EditorControl.PhysicalSize.Width + 50)
                Dim _h As Double = EditorControl.ActualHeight / (EditorControl.PhysicalSize.Height + 50)

                Select Case _zoomValue
                    Case 0 'best fit
                        ' Best fit takes the smaller ratio, so the net fits in both directions.
                        ' For example, _w 0.8 and _h 1.2 give 0.8.
                        If _w < _h Then
                            EditorControl.Zoom = _w
                        Else
                            EditorCustomControl.Zoom = _h
                        End If
                    Case -1 'fensterbreite
                        EditorControl.Zoom = _w
                    Case -2 'fensterhöhe
                        EditorCustomControl.Zoom = _h
                    ' The step modes shift the current zoom by the same step the mouse wheel uses.
                    ' Negative Tags other than 0 to -4 match no case and change nothing.
                    Case -3 'Vergrößern
                        EditorControl.Zoom += EditorControl.MOUSEWHEELSTEP
                    Case -4 'Verkleinern
                        EditorControl.Zoom -= EditorControl.MOUSEWHEELSTEP
                End Select
            End If

        Catch ex As Exception
            AppError.Message(ex)
        End Try
    End Sub

#Region "MenuInfo Click-Handler"
    Private Sub MenuInfoProduktregistrierung_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuInfoProduktregistrierung.Click
        Call Anwendung.StartRegistrierung()
    End Sub

    Private Sub MenuInfoHandbuch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuInfoHandbuch.Click
        System.Diagnostics.Process.Start("http://www.fachverlag.example/software/handbuch/")
    End Sub

    Private Sub MenuInfoHilfe_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuInfoHilfe.Click
        Dim wnd As New dlgSteuerung

        ' The help dialog is told which menu and which help file to show before it opens modally.
        wnd.HelpFileMenue = "Hilfe"
        wnd.HelpFileName = "Hilfe.mhtml"
        wnd.Owner = Me

        wnd.ShowDialog()
    End Sub

    Private Sub MenuInfoUeber_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuInfoUeber.Click
        Dim wnd As New AboutWindow()
        wnd.Owner = Me
        ' Show makes the about box non-modal. Setting Owner keeps it above the main window.
        wnd.Show()
    End Sub

    Private Sub MenuInfoInternet_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuInfoInternet.Click
        System.Diagnostics.Process.Start("http://www.software-hersteller.example")
    End Sub

    Private Sub MenuInfoUpdate_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuInfoUpdate.Click
        ' A check starts only while the updater is idle, so repeated clicks don't start
        ' overlapping checks. This manual check passes False, while the startup check in
        ' initializeUpdater passes True.
        If _updater.IsIdle Then
            _updater.CheckForUpdateAsync(False)
        End If
    End Sub

    Private Sub MenuSaveResources_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuSaveResources.Click
        Call Anwendung.Resources.SaveResourcen()
    End Sub


#End Region

#Region "Modus ändern"
    Private Sub ModusEditButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ModusEditButton.Click
        ' Edit mode is refused while any circuit or layout plan window is open. The toggle has
        ' already flipped on the click, so raising IsModusBearbeiten makes its binding read back
        ' the unchanged mode.
        If VerteilerplanManager.Instance.IsFensterOffen Then
            Call Anwendung.Hinweis(
                "Das Aktivieren des Bearbeiten-Modus ist nicht erlaubt.",
                "Der Bearbeiten-Modus darf erst aktiviert werden, wenn Sie alle Stromlaufplan- und Aufbauplan-Fenster geschlossen haben.")

            NotifyPropertyChanged("IsModusBearbeiten")
            Exit Sub
        End If

        EditorModus = InstromKernel.EditorModus.Bearbeiten
    End Sub


    Private Sub ModusVerteilerButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ModusVerteilerButton.Click
        EditorModus = InstromKernel.EditorModus.Verteilerplan
    End Sub

    Private Sub ModusBereicheButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ModusBereicheButton.Click
        EditorModus = InstromKernel.EditorModus.Bereichseinteilung
    End Sub
#End Region

#Region "Editor-Button Click-Handler"
    Private Sub SpeichernMenuButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles SpeichernMenuButton.Click
        AnlagenplanSpeichern()
    End Sub


    Private Sub PruefenMenuButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles PruefenMenuButton.Click
        Try
            Mouse.OverrideCursor = Cursors.Wait

            ' Labels are removed before the mode changes, so leftover labels from a calculation
            ' don't stay on the drawing.
            EditorCustomControl.Net.NetzZeichnen.LabelTyp = clsDef.enmLabel.Kein
            ' The check button toggles. From bearbeiten or Berechnung it runs the check, and in
            ' Pruefung a second click returns to edit mode.
            Select Case EditorCustomControl.Net.ButtonStatus
                Case clsDef.enmButtonStatus.bearbeiten, clsDef.enmButtonStatus.Berechnung
                    ' Each click builds a fresh clsPruefErgebnisse, so results from an earlier
                    ' check are never mixed in.
                    AnlageplanPruefen(New clsPruefErgebnisse(pruefParameter))
                Case clsDef.enmButtonStatus.Pruefung
                    ResetToEditModus()
            End Select
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Function AnlageplanPruefen(ByVal pruefErgebnisse As clsPruefErgebnisse) As Boolean
        Try
            Dim pp As clsPruefParam = pruefParameter
            Dim wndPruefung As dlgPruefung
            Mouse.OverrideCursor = Cursors.Wait

            ' If the check fails, the button is unchecked and the cursor cleared before any
            ' message. An exception is reported first; otherwise the error text is shown if there
            ' is one. The editor then returns to edit mode and the function returns False.
            If (Not pp.AnlagePruefen(EditorControl.Net, _projektVerwaltung.Projekt, pruefErgebnisse)) Then
                PruefenMenuButton.IsChecked = False
                Mouse.OverrideCursor = Nothing
                If Not pruefErgebnisse.e Is Nothing Then
                    AppError.Message(pruefErgebnisse.e)
                ElseIf Not String.IsNullOrEmpty(pruefErgebnisse.FehlerText) Then
                    Anwendung.Fehler(pruefErgebnisse.FehlerText)
                End If
                Me.ResetToEditModus()
                Return False
            End If
            ' After a successful check the net goes into Pruefung state. The check-related
            ' sub-buttons are cleared, so no display from an earlier run stays selected.
            EditorCustomControl.Net.ButtonStatus = clsDef.enmButtonStatus.Pruefung
            SpannungsfallMenuButton.IsChecked = False
            StrombegrenzungMenuButton.IsChecked = False
            MinKurzschlussstromButton.IsChecked = False
            MaxKurzschlussstromButton.IsChecked = False
            AbschaltzeitButton.IsChecked = False

            StatusBearbeitenPruefenBerechnen()
            'show modal window
            wndPruefung = New dlgPruefung

            wndPruefung.Owner = Me
            wndPruefung.PruefungsParameter = pp
            wndPruefung.PruefungsErgebnisse = pruefErgebnisse
            wndPruefung.Projekt = _projektVerwaltung.Projekt
            ' The cursor is cleared before the modal results dialog opens, because ShowDialog
            ' blocks until the user closes it.
            Mouse.OverrideCursor = Nothing
            wndPruefung.DialogModus = dlgPruefung.enmDialogModus.Pruefung
            wndPruefung.ShowDialog()
            Return True
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Function

    Private Sub BerechnenMenuButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BerechnenMenuButton.Click
        ' Calculation is available only when KannGewerbebau allows it. Otherwise the base-version
        ' notice is shown and the net is left as it is.
        If Anwendung.KannGewerbebau Then

            Try
                Mouse.OverrideCursor = Cursors.Wait
                EditorCustomControl.Net.NetzZeichnen.LabelTyp = clsDef.enmLabel.Kein
                ' Labels are cleared and the net redrawn before the calculation, so old result
                ' labels disappear even if the calculation fails.
                EditorCustomControl.Net.NetzBefehle.EventNetzNeuzeichnen()


                ' Calculation toggles the same way. Success sets Berechnung, which lets the check
                ' button run on the calculated net, and a click while in Berechnung returns to edit
                ' mode.
                Select Case EditorCustomControl.Net.ButtonStatus
                    Case clsDef.enmButtonStatus.bearbeiten, clsDef.enmButtonStatus.Pruefung
                        If pruefParameter.Berechnung(EditorCustomControl.Net) Then
                            EditorCustomControl.Net.ButtonStatus = clsDef.enmButtonStatus.Berechnung

                            ' After a successful calculation, the result display buttons start
                            ' unchecked, so the user chooses again which values to show.
                            SpannungAnzeigenMenuButton.IsChecked = False
                            StroemeAnzeigenMenuButton.IsChecked = False
                            WirkleistungenAnzeigenMenuButton.IsChecked = False
                            BlindleistungenAnzeigenMenuButton.IsChecked = False
                            DeltaUMenuButton.IsChecked = False
                            StatusBearbeitenPruefenBerechnen()
                        Else
                            ' A failed calculation unchecks its own toggle and returns to edit
                            ' mode, so the net never stays in a half-calculated state.
                            BerechnenMenuButton.IsChecked = False
                            ResetToEditModus()
                        End If
                    Case clsDef.enmButtonStatus.Berechnung
                        ResetToEditModus()
                End Select
            Finally
                Mouse.OverrideCursor = Nothing
            End Try

        Else
            Anwendung.HinweisBasisversion()
        End If
    End Sub


    Private Sub InfoButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles InfoButton.Click
        ' The info button reuses the splitter's double-click handler and passes Nothing for both
        ' arguments, so that handler must not use sender or e.
        GridSplitterInfo_MouseDoubleClick(Nothing, Nothing)
    End Sub

    Private Sub NeuMenuButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles NeuMenuButton.Click
        ' With a project open, a fresh context menu is built on every click, so its items match
        ' the current mode. Without a project, a new project is created directly.
        If clsProjekt.IsOpen Then
            Dim menu As New ContextMenu
            Dim item As MenuItem

            item = New MenuItem
            item.Header = Anwendung.Translate("Projekt")
            ' Tag 0 (project) and Tag 1 (plan) tell ContextMenuNeu_Click which one to create.
            item.Tag = 0
            AddHandler item.Click, AddressOf ContextMenuNeu_Click
            menu.Items.Add(item)

            If EditorModus = InstromKernel.EditorModus.Bearbeiten Then
                'nur im Edit-Modus bieten wir an, einen neuen Anlagenplan anzulegen
                item = New MenuItem
                item.Header = Anwendung.Translate("Anlagenplan")
                item.Tag = 1
                AddHandler item.Click, AddressOf ContextMenuNeu_Click
                menu.Items.Add(item)
            ElseIf EditorModus = InstromKernel.EditorModus.Verteilerplan Then
                'nur im VerteilerPlan-Modus bieten wir an, einen neuen Verteilerplan anzulegen
                item = New MenuItem
                item.Header = Anwendung.Translate("Verteilerplan")
                With Verteilerplaene.VerteilerplanManager.Instance
                    ' The distribution plan item uses the manager's command instead of a Click
                    ' handler, so the command's CanExecute enables or disables it. In area mode,
                    ' only the project entry is offered.
                    item.Command = .Befehle.cmdNewVerteilerplan
                    menu.Items.Add(item)
                End With
            End If

            NeuMenuButton.ContextMenu = menu
            NeuMenuButton.ContextMenu.IsOpen = True
        Else
            ProjektNeu(False)
        End If

    End Sub

    Private Sub BMKGenerierenButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BMKGenerierenButton.Click
        If EditorCustomControl.Net Is Nothing Then Exit Sub

        ' GenerateAllBMKs reports whether it did anything, and only then is the net redrawn.
        If BMK.GenerateAllBMKs(EditorCustomControl.Net) Then
            EditorCustomControl.NetzZeichnen()
        End If
    End Sub

    Private Sub BMKPruefenButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BMKPruefenButton.Click
        Dim anzFehler As Integer

        If EditorCustomControl.Net Is Nothing Then Exit Sub

        ' Pruefen returns the number of problems and marks them in the net. The net is always
        ' redrawn so the markings show; the count only chooses which message appears.
        anzFehler = BMK.Pruefen(EditorCustomControl.Net)
        EditorCustomControl.NetzZeichnen()

        If anzFehler = 0 Then
            Anwendung.Hinweis(Anwendung.Translate("Alle Betriebsmittelkennzeichen sind eindeutig vergeben."))
        Else
            Anwendung.Hinweis(Anwendung.Translate("Fehlende und nicht eindeutige Betriebsmittelkennzeichen sind markiert."))
        End If
    End Sub

#End Region

#Region "Editor-Modus ändern"

    ''' <summary>
    ''' Two groups are cleared here: the five check-result toggles and the five calculation-display
    ''' toggles. Any mode change starts with no result overlay selected.
    ''' </summary>
    Private Sub ResetSubButtonsCheckedState()
        SpannungsfallMenuButton.IsChecked = False
        StrombegrenzungMenuButton.IsChecked = False
        MinKurzschlussstromButton.IsChecked = False
        MaxKurzschlussstromButton.IsChecked = False
        AbschaltzeitButton.IsChecked = False
        SpannungAnzeigenMenuButton.IsChecked = False
        StroemeAnzeigenMenuButton.IsChecked = False
        WirkleistungenAnzeigenMenuButton.IsChecked = False
        BlindleistungenAnzeigenMenuButton.IsChecked = False
        DeltaUMenuButton.IsChecked = False
    End Sub

    Private Sub ResetToEditModus()
        ' While a plan window is open the mode stays, as ModusEditButton_Click refuses it.
        If Not VerteilerplanManager.Instance.IsFensterOffen Then EditorModus = InstromKernel.EditorModus.Bearbeiten
        ' The editor always takes the window's mode. While a plan window is open, that can still
        ' be Verteilerplan.
        EditorCustomControl.EditorModus = EditorModus

        ResetSubButtonsCheckedState()

        EditorCustomControl.Net.NetzZeichnen.LabelTyp = clsDef.enmLabel.Kein
        ' The net goes back to bearbeiten, so the next check or calculation click runs again
        ' instead of toggling off.
        EditorCustomControl.Net.ButtonStatus = clsDef.enmButtonStatus.bearbeiten
        Me.StatusBearbeitenPruefenBerechnen()
        EditorCustomControl.Net.NetzBefehle.EventNetzNeuzeichnen()
    End Sub

    Private Sub OnEditiermodusAktivieren()
        ' ResetToEditModus clears the same buttons again. Both calls leave the same state.
        Call ResetSubButtonsCheckedState()
        Me.ResetToEditModus()
    End Sub

    Private Sub setupVerteilerplanCommands()
        With VerteilerplanManager.Instance
            VerteilerAddButton.Command = .Befehle.cmdAddToVerteilerplan
            VerteilerRemoveButton.Command = .Befehle.cmdRemoveFromVerteilerplan
            VerteilerUmgebungButton.Command = .Befehle.cmdSelectUmgebung
            MenuVerteilerplanNeu.Command = .Befehle.cmdNewVerteilerplan

            ' The manager gets the layout, component-list and circuit-plan print routines as
            ' delegates. The plan windows it opens print through these delegates.
            .DruckeAufbauplan = AddressOf Formularwesen.KonfigurationsListe.DruckeAufbauplan
            .DruckeAufbauplanKomponenten = AddressOf Formularwesen.KonfigurationsListe.DruckeAufbauplanKomponentenliste
            .DruckeStromlaufplan = AddressOf Formularwesen.KonfigurationsListe.DruckeStromlaufplan
        End With
    End Sub

    Private Sub AufbauplanButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles AufbauplanButton.Click
        With VerteilerplanManager.Instance
            ' The layout and circuit-plan windows get AnlagenplanSpeichern as a callback, so
            ' saving from them uses the same backup and new-plant handling as the main window.
            .ShowAufbauplan(.SelectedPlan, _projektVerwaltung.Projekt, AddressOf Me.AnlagenplanSpeichern)
        End With
    End Sub

    Private Sub StromlaufplanButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles StromlaufplanButton.Click
        With VerteilerplanManager.Instance
            .ShowStromlaufplan(.SelectedPlan, _projektVerwaltung.Projekt, AddressOf Me.AnlagenplanSpeichern)
        End With
    End Sub

    Private Sub VerteilerplanManagerChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' Changes to Plaene and SelectedPlan rebuild the plan menu and redraw the net, but the
        ' redraw happens only in distribution mode, where plan membership is visible. SelectedPlan
        ' also runs Update. IsInited only rebuilds the menu.
        If e.PropertyName = "Plaene" Then
            'wir haben neue Pläne, da brauchen wir neue MenuEinträge
            Call UpdateVerteilerplanMenu()

            If IsModusVerteiler Then Call EditorCustomControl.NetzZeichnen()
        ElseIf e.PropertyName = "SelectedPlan" Then
            Call Update()
            Call UpdateVerteilerplanMenu()

            If IsModusVerteiler Then Call EditorCustomControl.NetzZeichnen()
        ElseIf e.PropertyName = "IsInited" Then
            Call UpdateVerteilerplanMenu()
        Else 'wir wollen uns um andere Änderungen nicht kümmern
        End If
    End Sub

    Private Sub UpdateVerteilerplanMenu()
        'evtl alle die bisher gemerkt wahren löschen
        If MenuVerteilerplan.Items.Count > _menuVerteilerplanStaticMenuItemCount Then
            For i As Integer = MenuVerteilerplan.Items.Count - 1 To _menuVerteilerplanStaticMenuItemCount Step -1
                MenuVerteilerplan.Items.RemoveAt(i)
            Next
        End If

        With VerteilerplanManager.Instance
            ' The separator and plan entries are added only once the manager is initialised and
            ' has at least one plan. With no plans, the menu shows just its static items.
            If .IsInited AndAlso .PlaeneCount > 0 Then
                MenuVerteilerplan.Items.Add(New Separator) 'trennender separator

                For Each p As Verteilerplan In .Plaene
                    'für jeden VerteilerPlan erzeuge einen MenuEintrag
                    Dim curMenuItem As New MenuItem

                    curMenuItem.Header = p.Bezeichnung
                    curMenuItem.Tag = p
                    ' IsCheckable is False, so a click doesn't toggle the checkmark. The mark
                    ' comes only from the reference comparison with SelectedPlan each time the
                    ' menu is rebuilt.
                    curMenuItem.IsCheckable = False
                    curMenuItem.IsChecked = Object.ReferenceEquals(.SelectedPlan, p)

                    AddHandler curMenuItem.Click, AddressOf MenuVerteilerplan_PlanLaden_Click

                    MenuVerteilerplan.Items.Add(curMenuItem)
                Next
            End If
        End With
    End Sub

    Private Function EditObjectDelegate(o As clsObjekt, wndOwner As Window) As Boolean

        ' With no object, nothing is edited and False is returned.
        If o Is Nothing Then Return False

        'wir nehmen als Normaldialog die Edit-Funktion vom EditorControl 
        'Das Betriebsmittel kann man addieren, Anzeige ist aber auch 
        'jeder anderes Komponente
        Return Netz_GUI.EditorControl.EditObject(o, wndOwner)

    End Function

    Private Sub editor_SingleClick(ec As Netz_GUI.EditorControl, e As MouseButtonEventArgs)
        ' Editor clicks are handled here only in distribution mode. In every other mode, the
        ' editor's own handling is left unchanged.
        If EditorModus <> InstromKernel.EditorModus.Verteilerplan Then Exit Sub

        If e.ChangedButton = MouseButton.Middle Then
            'wir brauchen in dem Verteilerplan-Manager einen Befehlsverteiler
            With VerteilerplanManager.Instance
                ' A middle click activates the plan for the object, but only when the command
                ' allows it at that moment.
                If .Befehle.cmdActivateVerteilerplanForObjekt.CanExecute(Nothing) Then .Befehle.cmdActivateVerteilerplanForObjekt.Execute(Nothing)
            End With

        End If
    End Sub

    Private Sub editor_DoubleClick(ec As Netz_GUI.EditorControl, e As MouseButtonEventArgs)
        If EditorModus <> InstromKernel.EditorModus.Verteilerplan Then Exit Sub

        If e.ChangedButton = MouseButton.Left Then
            'wir brauchen in dem Verteilerplan-Manager einen Befehlsverteiler
            With VerteilerplanManager.Instance
                With .Befehle.cmdAddToVerteilerplan
                    ' A left double-click adds the object when possible and otherwise removes it.
                    ' Exit Sub after adding stops the remove command, which might become
                    ' executable right after the add, from undoing it in the same click.
                    If .CanExecute(Nothing) Then
                        .Execute(Nothing)
                        Exit Sub
                    End If
                End With

                With .Befehle.cmdRemoveFromVerteilerplan
                    If .CanExecute(Nothing) Then
                        .Execute(Nothing)
                    End If
                End With
            End With

        End If
    End Sub

#End Region

#Region "Updater"
    ''' <summary>
    ''' Wir laden einen Updater-Dienst, der den Updatestatus im Hauptfenster dann anzeigt
    ''' </summary>
    ''' <remarks>Der Updater wird nur 1 mal initialisiert</remarks>
    Private Sub initializeUpdater()
        ' The updater is created and started only once. The startup check passes True, while the
        ' manual menu check passes False.
        If _updater Is Nothing Then
            _updater = Anwendung.CreateOnlineUpdater()
            _updater.CheckForUpdateAsync(True)
        End If
    End Sub

#End Region

End Class
