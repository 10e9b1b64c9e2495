' Handles the main window's project and plan menu commands: creating, opening, saving, importing
' and exporting project database files, loading single plans, and switching the label display of
' the network editor. Most commands first ask darfAnlagenplanEntladen whether the current plan may
' be unloaded. They then work through the shared _projektVerwaltung object and finish by
' refreshing the title with SetWindowTitel, resetting EditorCustomControl and calling Update.
' Files that are created, opened or saved under a new name are added to ProjektListe, after which
' UpdateProjektMenu rebuilds the recent-files submenu and IsProjektListe is raised as changed.
' Long operations set Mouse.OverrideCursor to the wait cursor and clear it again in Finally
' blocks. The label toggle buttons all write the single
' EditorCustomControl.Net.NetzZeichnen.LabelTyp value, so at most one label type is active at a
' time.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Threading
Imports SyviNor
Imports InstromKernel
Imports Netzeditor

Partial Public Class MainWindow
    Inherits Window
    Implements INotifyPropertyChanged


#Region "   Menu-Event- und -Hilfsroutinen"

#Region "   Anlagenplan- und Projektverwaltung"

    ''' <summary>
    ''' In EditProjekt mode, management goes to the shared VerteilerplanManager instance with this
    ''' window passed in; in every other editor mode, the window's own plan management is opened.
    ''' </summary>
    Private Sub VerwaltungOeffnenMenuButton_Click(sender As Object, e As RoutedEventArgs) Handles VerwaltungOeffnenMenuButton.Click
        If EditorModus = InstromKernel.EditorModus.EditProjekt Then
            ' globale Verteilerplanverwaltung
            Verteilerplaene.VerteilerplanManager.Instance.Verwalten(Me)
        Else
            ' lokale Anlagenplanverwaltung
            AnlagenVerwaltung()
        End If
    End Sub

    ' über Contextmenu angeklickt -> neu erstellung
    ' ansonsten aufruf von aussen mit Contextmenu-tag 
    Private Sub ContextMenuNeu_Click(sender As Object, e As RoutedEventArgs)
        ' The menu item's Tag picks the action: 0 creates a new project based on the empty
        ' database, and 1 creates a new plan in the open project. Any other value does nothing.
        ' e.Source must be a MenuItem, otherwise DirectCast throws.
        Select Case CInt(DirectCast(e.Source, MenuItem).Tag)
            Case 0 : ProjektNeu(False)
            Case 1 : MenuAnlagenplanNeu_Click(Nothing, Nothing)
        End Select
    End Sub


    Private Sub EditorControl_SelectionClicked()
        Select Case EditorModus
            Case InstromKernel.EditorModus.EditProjekt
            Case InstromKernel.EditorModus.EditAnlage
        End Select
    End Sub

    Private Sub EditorControl_ObjectSelectionChanged()
        ' A change of the selected editor object only triggers a general Update of the window
        ' state.
        Update()
    End Sub

    Private Sub MenuAnlagenplan_AnlageLaden_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Loads the clsAnlage held in the clicked item's Tag by its ProjektID. There is no Catch,
        ' so exceptions reach the caller, but the Finally still clears the wait cursor on every
        ' path. Update runs even when unloading was refused or the load was blocked.
        Try
            If Me.darfAnlagenplanEntladen() Then

                Dim anlage As clsAnlage = CType(CType(e.Source, MenuItem).Tag, clsAnlage)

                ' In the basis version, a plan flagged Gewerbe is not loaded: the user only sees
                ' the notice, and the current plan stays in the editor.
                If Anwendung.IstBasisversion AndAlso anlage.Gewerbe Then '25.06.2014, Ladenen von Gewerbeanlage in Basisversion verhindern
                    Anwendung.HinweisGewerbeAnlage()
                Else
                    Mouse.OverrideCursor = Cursors.Wait
                    _projektVerwaltung.AnlagenplanLaden(anlage.ProjektID)
                    SetWindowTitel()
                    ' As after every plan switch in this file, the editor control is reset once
                    ' the new title is set.
                    EditorCustomControl.Reset()
                End If
            End If

            Update()
        Finally
            Mouse.OverrideCursor = Nothing
        End Try

    End Sub

    Private Sub MenuProjekt_ProjektLaden_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Handles the entries built by UpdateProjektMenu, whose Tag holds the full file path. A
        ' missing file is never opened; if the user agrees, it is removed from ProjektListe and
        ' the submenu is rebuilt without it.
        Dim FileName As String = CType(CType(e.Source, MenuItem).Tag, String)

        If Not System.IO.File.Exists(FileName) Then
            If Anwendung.Rueckfrage(String.Format("Datei '{0}' nicht gefunden!" & vbNewLine & vbNewLine & _
                                                  "Soll dieser Eintrag aus der Liste der zuletzt geöffneten Projekte gelöscht werden?", FileName), "", MessageBoxButton.YesNo, Nothing) = MessageBoxResult.Yes Then
                ProjektListe.DeleteEntry(FileName)
                UpdateProjektMenu()
            End If
            Exit Sub
        End If

        ProjektOeffnen(FileName)
    End Sub

    Private Sub MenuProjektProjektdaten_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektProjektdaten.Click
        ' The dialog is modal with this window as owner. Its result is ignored, and Update runs
        ' only while a project is open.
        Dim Projektdaten As New ProjektdatenWindow(_projektVerwaltung) With {.Owner = Me}
        Projektdaten.ShowDialog()

        If _projektVerwaltung IsNot Nothing AndAlso Netzeditor.clsProjekt.IsOpen Then
            Update()
        End If
    End Sub

    '17.05.2013, Neue Projektdatei erzeugen
    Private Sub MenuProjektNeu_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektNeu.Click
        ProjektNeu()
    End Sub

    '15.03.2012, Aufteilung: ProjektNeu
    Private Sub ProjektNeu(Optional ByVal basisIstAktuellesProjekt As Boolean = False)
        ' With basisIstAktuellesProjekt False, ErzeugeNeuesProjekt starts from
        ' Anwendung.LeereDatenbank and a fresh plan is then created. With True, the open project
        ' file is the base, and the plan with the previously current ProjektID is loaded again
        ' afterwards. The Projektdaten dialog runs between creation and loading the plan.
        Try
            If Not darfAnlagenplanEntladen() Then Exit Sub

            Dim dco As New Microsoft.Win32.SaveFileDialog
            dco.InitialDirectory = Anwendung.Projektpfad
            dco.Filter = Anwendung.Translate("Projektdatei") & "|*.mdb"
            dco.ValidateNames = True
            dco.OverwritePrompt = True
            If Not basisIstAktuellesProjekt Then dco.Title = Anwendung.Translate("Neue Projektdatei")

            If dco.ShowDialog(Me) Then
                ' Choosing exactly the path of the open project exits before anything is created
                ' or the cursor changes.
                If dco.FileName.Equals(Me._projektVerwaltung.ProjektDateiname) = True Then Exit Sub

                Mouse.OverrideCursor = Cursors.Wait

                Dim basis As String
                Dim projektId As Integer
                If basisIstAktuellesProjekt Then
                    basis = _projektVerwaltung.ProjektDateiname
                    ' The ID is read before ErzeugeNeuesProjekt runs so the same plan can be
                    ' loaded in the new file afterwards.
                    projektId = _projektVerwaltung.Projekt.ProjektID
                Else
                    basis = Anwendung.LeereDatenbank
                    'als Basis dient hier eine leere epINSTROM-Datenbank
                End If

                If _projektVerwaltung.ErzeugeNeuesProjekt(basis, dco.FileName) Then
                    SetWindowTitel()

                    Dim Projektdaten As New ProjektdatenWindow(_projektVerwaltung)
                    Projektdaten.Owner = Me
                    ' The wait cursor is cleared before the modal dialog so the user edits with a
                    ' normal cursor; the Finally clears it again in any case.
                    Mouse.OverrideCursor = Nothing
                    Projektdaten.ShowDialog()

                    If basisIstAktuellesProjekt Then
                        _projektVerwaltung.AnlagenplanLaden(projektId)
                    Else
                        _projektVerwaltung.ErzeugeNeueAnlage()
                    End If

                    ProjektListe.Add(dco.FileName)
                    UpdateProjektMenu()
                    NotifyPropertyChanged("IsProjektListe")
                End If
            End If

            ' Runs whenever a project is open, including after the save dialog was cancelled or
            ' creation failed.
            If Netzeditor.clsProjekt.IsOpen Then Update()

        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub


    Private Sub MenuProjektOeffnen_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektOeffnen.Click, ProjektOeffnenMenuButton.Click
        ProjektOeffnen()
    End Sub

    Private Sub MenuProjektSpeichern_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektSpeichern.Click
        ' Save writes a new project file first. The plan is saved into it (a new plan as new), and
        ' the title is updated, only if that succeeded.
        If ProjektSpeichernUnter(True) Then
            Dim anlage As clsAnlage = _projektVerwaltung.Projekt.Anlage
            _projektVerwaltung.AnlagenplanSpeichern(True, If(anlage.IstNeu, anlage, Nothing))
            SetWindowTitel()
        End If
    End Sub


    Private Sub MenuProjektBeenden_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektBeenden.Click
        Me.Close()
    End Sub

#Region "   Projekt: Im- / Export"

    Private Sub MenuProjektExportMeBeDo_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektExportMeBeDo.Click
        ProjektExport(New clsXDoc(enmXML_Typ.ELEKTROmanager))
    End Sub

    Private Sub MenuProjektExportDDS_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektExportDDS.Click
        ProjektExport(New clsXDoc(enmXML_Typ.DDS_CAD))
    End Sub

    Private Sub MenuProjektExportGMC_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektExportGMC.Click
        ProjektExport(New clsXDoc(enmXML_Typ.GMC_Profitest))
    End Sub

    Private Sub MenuProjektExportSonel_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektExportSonel.Click
        ProjektExport(New clsXDoc(enmXML_Typ.Sonel))
    End Sub

    Private Sub ProjektExport(ByVal Def As clsXDoc)
        ' Checks run in a fixed order: a project must be loaded, the program must not be the basis
        ' version, and the plan must be allowed to unload. Only then is the current plan saved and
        ' edit mode activated before ProjektExportExecute shows the export dialog. Exceptions are
        ' reported through AppError.Message rather than passed on.
        Try

            If Not IstProjektGeladen() Then Exit Sub

            If Anwendung.IstBasisversion Then
                Anwendung.HinweisBasisversion()
                Exit Sub
            End If

            If Not darfAnlagenplanEntladen() Then Exit Sub

            AnlagenplanSpeichern() '22.11.2013
            OnEditiermodusAktivieren()
            ProjektExportExecute(Def)

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub


    Private Sub MenuProjektImportMeBeDo_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektImportMeBeDo.Click
        ProjektImport(New clsXDoc(enmXML_Typ.ELEKTROmanager))
    End Sub

    Private Sub MenuProjektImportDDS_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektImportDDS.Click
        ProjektImport(New clsXDoc(enmXML_Typ.DDS_CAD))
    End Sub

    Private Sub MenuProjektImportGMC_Click(sender As Object, e As RoutedEventArgs) Handles MenuProjektImportGMC.Click
        ProjektImport(New clsXDoc(enmXML_Typ.GMC_Profitest))
    End Sub

    Private Sub ProjektImport(ByVal Def As clsXDoc)
        ' Unlike export, import needs no loaded project, because the import dialog can create a
        ' new project through CreateImportProjekt.
        Try
            If Anwendung.IstBasisversion Then
                Anwendung.HinweisBasisversion()
                Exit Sub
            End If

            If Not darfAnlagenplanEntladen() Then Exit Sub

            Dim dlg As New Microsoft.Win32.OpenFileDialog
            Dim DDS_Import As Boolean = False

            dlg.Title = Anwendung.Translate("Importdatei wählen")
            dlg.Filter = Def.MeineBezeichnung & " |*" & Def.Extension
            dlg.InitialDirectory = Anwendung.Exportpfad  '01.04.2012
            dlg.Multiselect = False

            ' Only this import type looks for a default file via Def.DDS_DefaultFileName. If that
            ' file exists, the dialog starts in its folder. If the user then answers Yes, the file
            ' is taken without showing the dialog, and DDS_Import is set for the import dialog.
            If Def.Typ = enmXML_Typ.DDS_CAD Then
                '19.10.2012, beim Import eines DDS_XML-Files aus epINSTROM heraus
                '            automatisch die Datei ExportForEpInstrom.dds laden, wenn 
                '            das DDS-Projekt auch noch existiert
                Dim dateiName As String = Nothing
                If Def.DDS_DefaultFileName(dateiName, "ExportForEpInstrom.dds") AndAlso _
                   System.IO.File.Exists(dateiName) Then
                    dlg.InitialDirectory = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(dateiName))
                    If Anwendung.Rueckfrage("Daten aus letztem aktivem DDS-Projekt übernehmen?", "", MessageBoxButton.YesNo, Nothing) = MessageBoxResult.Yes Then
                        dlg.FileName = dateiName
                        DDS_Import = True
                    End If
                End If
            End If

            ' result is True when a file was preset by the question above, otherwise it is
            ' whatever the open dialog returns. Cancelling gives False, and nothing is imported.
            Dim result As Boolean?
            If String.IsNullOrEmpty(dlg.FileName) Then
                result = dlg.ShowDialog()
            Else
                result = True
            End If
            'HINWEIS: muss an beiden Stellen geprüft werden, da bei der Rückfrage 
            '         vom DDS-Export vor dem Start automatisch auf "ja" geklickt wird

            If result Then ProjektImportExecute(dlg.FileName, Def, DDS_Import)

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    Private Sub ProjektImportExecute(ByVal Dateiname As String, ByVal Def As clsXDoc, ByVal DDS_Import As Boolean)
        ' Reads the plan list from the chosen file and shows dlgProjektImport. That dialog
        ' receives CreateImportProjekt and RefreshProjekt as callbacks. Afterwards the code either
        ' rolls back or loads the imported plan, depending on how the dialog ended. No reload
        ' happens if the import never started.
        If Anwendung.IstBasisversion Then
            Anwendung.HinweisBasisversion()
            Exit Sub
        End If

        Try
            Dim Import As New clsProjektImport(Def, Dateiname)

            Dim Anlagen As ObjectModel.ObservableCollection(Of clsProjektImportAnlage) = Nothing

            ' The current file and plan ID are captured before the dialog, because the
            ' CreateImportProjekt callback can switch _projektVerwaltung to a new file. These
            ' values are needed to return there if the user cancels.
            Dim ursprungsDatei As String = _projektVerwaltung.ProjektDateiname
            Dim ursprungsAnlage As Integer = _projektVerwaltung.Projekt.ProjektID

            If Import.ReadAnlagenListe(Anlagen) Then
                ' Only with a loaded project is the import pointed at it; without one,
                ' Import.Projekt stays unset.
                If IstProjektGeladen() Then Import.Projekt = _projektVerwaltung.Projekt

                Dim dlg As New Netz_GUI.dlgProjektImport(Import, Anlagen, AddressOf CreateImportProjekt, AddressOf RefreshProjekt, DDS_Import)
                dlg.Owner = Me
                dlg.ShowDialog()

                If dlg.gestartet Then
                    Try
                        Mouse.OverrideCursor = Cursors.Wait
                        ' On cancellation after the import started, there are two cases. If the
                        ' import went into an existing project and a first plan ID is known, that
                        ' plan is reloaded. Otherwise the database is closed, a newly created
                        ' project file and its temp file are deleted, and the original file and
                        ' plan are opened again.
                        If dlg.BenutzerAbbruch Then
                            'Rückgängig machen ->
                            If Not Import.NeuesProjekt AndAlso dlg.AnlagenId_first > 0 Then
                                ' letztes Projekt laden und die 1. Anlage aktivieren
                                _projektVerwaltung.AnlagenplanLaden(dlg.AnlagenId_first)
                            Else
                                ' neuanlegen
                                ' temporäre Datenbank ist noch gelockt
                                ' ProjektdateiName.bak löschen, ProjektdateiName.bak löschen, ProjektdateiName.Laufwerknamen-Projektname.bak löschen

                                _projektVerwaltung.Projekt.CloseProjektDB()
                                ' Deletion is limited to a project the import created itself; an
                                ' existing target database is only closed.
                                If Import.NeuesProjekt Then
                                    System.IO.File.Delete(_projektVerwaltung.ProjektDateiname)
                                    System.IO.File.Delete(Anwendung.ProjektTempFileName(_projektVerwaltung.ProjektDateiname))
                                End If

                                ' If no file was open before the import, nothing is reopened after
                                ' the rollback.
                                If Not String.IsNullOrEmpty(ursprungsDatei) Then
                                    If _projektVerwaltung.DateiLaden(ursprungsDatei) Then
                                        _projektVerwaltung.AnlagenplanLaden(ursprungsAnlage)
                                    End If
                                End If
                            End If
                        Else
                            ' After a completed import, the first imported plan is loaded when its
                            ' ID is positive. Otherwise the project's current plan is loaded again
                            ' by its own ProjektID.
                            If dlg.AnlagenId_first > 0 Then
                                _projektVerwaltung.AnlagenplanLaden(dlg.AnlagenId_first)
                            Else
                                _projektVerwaltung.AnlagenplanLaden(_projektVerwaltung.Projekt.Anlage.ProjektID)
                            End If
                        End If

                        ' Every outcome of a started import ends the same way: new title, reset
                        ' editor, empty UndoInfo list and a full Update.
                        SetWindowTitel()
                        EditorCustomControl.Reset()
                        UndoInfo.Clear()
                        Update()

                    Finally
                        Mouse.OverrideCursor = Nothing
                    End Try

                End If
            End If

        Catch ex As Exception
            AppError.Message(ex, False)

        Finally
            Mouse.OverrideCursor = Nothing
        End Try

    End Sub

    Private Sub ProjektExportExecute(ByVal Def As clsXDoc)
        ' Builds one clsProjektExportAnlage per plan, sorted by bezeichnung. Each entry gets
        ' ProjektGebaeude defaulted to the project name when it is empty. If Deckblatt.Projektname
        ' is itself empty, the file name is used instead; for example, a project file Halle3.mdb
        ' yields Halle3. When the dialog reports Reloaded, the plan that was open before is loaded
        ' again.
        Try

            ' The plan ID is read before the dialog because the reload afterwards needs it.
            Dim ProjektId As Integer = _projektVerwaltung.Projekt.Anlage.ProjektID '03.06.2013
            Dim Export As New clsProjektExport(Def)
            Dim ExportAnlage As clsProjektExportAnlage
            Dim Anlagen As New ObjectModel.ObservableCollection(Of clsProjektExportAnlage)

            Dim Projektname As String = _projektVerwaltung.Projekt.Deckblatt.Projektname
            If String.IsNullOrEmpty(Projektname) Then
                Projektname = System.IO.Path.GetFileNameWithoutExtension(_projektVerwaltung.ProjektDateiname)
            End If

            Export.Projekt = _projektVerwaltung.Projekt

            Dim List As New List(Of clsAnlage)

            ' If AnlagenListe returns False, no dialog is shown and nothing else happens.
            If Export.Projekt.AnlagenListe(List, clsAnlage.enmSortierNach.bezeichnung) Then

                For Each a As clsAnlage In List
                    ExportAnlage = New clsProjektExportAnlage() With {.Anlage = a}
                    If String.IsNullOrEmpty(ExportAnlage.ProjektGebaeude) Then ExportAnlage.ProjektGebaeude = Projektname
                    Anlagen.Add(ExportAnlage)
                Next

                ' 27.05.2015
                ' Export der DDS-Projekte erstmal gesperrt (Neue DDS-Export Funktion Einstellen)
                ' 18.06.2015, Export der DDS-Probekte wieder frei. (Neue DDS-Export-Funktion)

                Dim dlg As New Netz_GUI.dlgProjektExport(Export, Anlagen, _projektVerwaltung.Netz)
                dlg.Owner = Me
                dlg.ShowDialog()


                If dlg.Reloaded Then

                    ' For this export type only, Export runs an extra step on Export.DateinameZiel
                    ' before the plan is reloaded.
                    If Def.Typ = enmXML_Typ.GMC_Profitest Then
                        '18.03.2013, Export als GMC-Projekt
                        Export.KommunikationGMC(Export.DateinameZiel)
                    End If

                    Try
                        Mouse.OverrideCursor = Cursors.Wait
                        _projektVerwaltung.AnlagenplanLaden(ProjektId)

                        SetWindowTitel()
                        EditorCustomControl.Reset()

                        Update()
                    Finally
                        Mouse.OverrideCursor = Nothing
                    End Try
                End If

            End If

        Catch ex As Exception
            AppError.Message(ex, False)

        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Function CreateImportProjekt(ByRef ProjektDateiName As String, ByVal dlgImport As Netz_GUI.dlgProjektImport, ByVal ZielDateiWaehlen As Boolean) As clsProjekt
        ' Callback for dlgProjektImport. With ZielDateiWaehlen, the user picks the target in a
        ' save dialog prefilled with ProjektDateiName; otherwise ProjektDateiName is used as it
        ' is. A new project based on the empty database is created there, recorded in ProjektListe
        ' and returned. An empty name or a failed creation returns Nothing.
        Dim FileName As String = Nothing
        If ZielDateiWaehlen Then
            'ProjektImport von: MeBeDo, DDS oder GMC
            'benutzerdefinierter Projektname
            Dim dlg As New Microsoft.Win32.SaveFileDialog
            dlg.InitialDirectory = Anwendung.Projektpfad
            dlg.FileName = ProjektDateiName
            dlg.Filter = Anwendung.Translate("Projektdatei") & "|*.mdb"
            dlg.ValidateNames = True
            dlg.OverwritePrompt = True
            dlg.Title = Anwendung.Translate("Neue Projektdatei")

            ' The chosen name is discarded when dlgImport is no longer loaded, which makes the
            ' function return Nothing.
            If dlg.ShowDialog(Me) AndAlso dlgImport.IsLoaded Then FileName = dlg.FileName
        Else
            FileName = ProjektDateiName
        End If

        If Not String.IsNullOrEmpty(FileName) AndAlso _projektVerwaltung.ErzeugeNeuesProjekt(Anwendung.LeereDatenbank, FileName) Then
            ProjektListe.Add(_projektVerwaltung.ProjektDateiname)
            UpdateProjektMenu()
            NotifyPropertyChanged("IsProjektListe")

            Return _projektVerwaltung.Projekt
        End If

        Return Nothing
    End Function


    Private Sub RefreshProjekt()
        ' Callback for the import dialog: refreshes the plan list, shows the demo notice in a
        ' valid demo, and then saves the project file with the same path as both source and
        ' target.
        Try

            Mouse.OverrideCursor = Cursors.Wait
            _projektVerwaltung.RefreshAnlagenListe()

            ' 19.04.2013
            If Anwendung.IsValidDemo Then _projektVerwaltung.InfoDialogDemoversion()

            _projektVerwaltung.SaveProjektFile(_projektVerwaltung.ProjektDateiname, _projektVerwaltung.ProjektDateiname)

        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

#End Region

    Private Sub ProjektOeffnen()
        ' The filter also allows .bak backup files; the chosen path goes to the overload below,
        ' which does all checks.
        Try
            Dim dco As New Microsoft.Win32.OpenFileDialog
            dco.InitialDirectory = Anwendung.Projektpfad
            dco.Filter = Anwendung.Translate("Projektdatei") & "|*.mdb|" & _
                         Anwendung.Translate("letzte Sicherung") & "|*.bak"

            If dco.ShowDialog(Me) Then
                ProjektOeffnen(dco.FileName)
            End If

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    Private Sub ProjektOeffnen(ByVal FileName As String)
        ' After DateiLaden, the most recently saved plan is opened; a new plan is created only
        ' when the project has no plans at all. The closing block depends on clsProjekt.IsOpen,
        ' not on the DateiLaden result. It therefore also runs when loading failed but a previous
        ' project is still open, and FileName is then still added to ProjektListe.
        Try
            'Reihenfolge: maßgebend für Eingabe in Datenbank
            If Not Me.darfAnlagenplanEntladen() Then Exit Sub ' Anlagendaten sichern

            Mouse.OverrideCursor = Cursors.Wait

            If _projektVerwaltung.DateiLaden(FileName) Then
                ' Projekt erfolgreich geladen
                ' Reihenfolge = wichtig
                ' 1. Projektdaten ok
                ' OK Gebäudedaten
                ' OK Anlagenliste 
                ' 2. Anlagendaten

                ' 13.12.2010, letzte Anlage öffnen
                If Not LetzteAnlageOeffnen(clsAnlage.enmSortierNach.ZuletztGespeichert) Then
                    ' LetzteAnlageOeffnen returns False only for an empty plan list, so this runs
                    ' only for a project without plans.
                    _projektVerwaltung.ErzeugeNeueAnlage()
                End If

            End If

            If Netzeditor.clsProjekt.IsOpen Then
                EditorCustomControl.Reset() ' 08.01.2011, Redim-Fehler bei neuem Projekt, 1. Anlage
                UndoInfo.Clear() '07.05.2013, Undostack löschen
                Update() '08.01.2011

                ProjektListe.Add(FileName)
                UpdateProjektMenu()
                NotifyPropertyChanged("IsProjektListe")
            End If

        Catch ex As Exception
            AppError.Message(ex, False)
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    ' 13.12.2010, letzte Anlage öffnen
    Private Function LetzteAnlageOeffnen(ByVal Sortiert As clsAnlage.enmSortierNach) As Boolean
        ' Tries the plans in list order until one loads, sets the title, and stops. For example,
        ' with IDs 7 and 3, if 7 fails and 3 loads, plan 3 is opened. A non-empty list always
        ' returns True, even when no plan could be loaded (the user then gets a notice). Only an
        ' empty list returns False.
        Dim AnlagenListe As List(Of clsAnlage)

        If Sortiert = clsAnlage.enmSortierNach.ZuletztGespeichert Then
            AnlagenListe = _projektVerwaltung.AnlagenZuletztGespeichert()
        Else
            'HINWEIS: nicht tauschen, da eine zweite Sortierung entfällt, 
            'wenn die Bezeichnungen in der Datenbank doppelt akzeptiert werden
            AnlagenListe = _projektVerwaltung.AnlagenNachBezeichnung
        End If

        If AnlagenListe.Count > 0 Then
            Dim geladen As Boolean = False

            For i As Integer = 0 To AnlagenListe.Count - 1
                If _projektVerwaltung.AnlagenplanLaden(AnlagenListe(i).ProjektID) Then
                    SetWindowTitel()
                    geladen = True
                    Exit For
                End If
            Next

            If Not geladen Then
                Anwendung.Hinweis(Anwendung.Translate("Es konnte keine Anlage geladen werden!"), "", MessageBoxButton.OK, Nothing)
            End If

            Return True
        End If

        Return False

    End Function

    Private Function ProjektSpeichernUnter(ByVal ShowProjektDialog As Boolean) As Boolean
        ' Returns True only when a target file was picked, the optional Projektdaten dialog was
        ' confirmed, and NeueProjektDatenbank created the new database from the current file. Only
        ' then does ProjektDateiname switch to the new path and get added to the list.
        Dim Erfolg As Boolean
        Dim dco As New Microsoft.Win32.SaveFileDialog

        dco.InitialDirectory = Anwendung.Projektpfad
        dco.Filter = Anwendung.Translate("Projektdatei") & "|*.mdb"
        dco.ValidateNames = True
        dco.OverwritePrompt = True  '07.03.2012
        dco.Title = Anwendung.Translate("Neue Projektdatei")

        If dco.ShowDialog(Me) Then

            Dim OK As Boolean = True

            If ShowProjektDialog Then
                ' The Projektdaten dialog gets the target path. Closing it without confirming
                ' yields False, which cancels the save before any database is written.
                OK = (New ProjektdatenWindow(_projektVerwaltung, dco.FileName) With {.Owner = Me}).ShowDialog()
            End If

            If OK AndAlso _projektVerwaltung.Projekt.NeueProjektDatenbank(_projektVerwaltung.ProjektDateiname, dco.FileName) Then
                ' The path changes only after the new database exists, so a failure leaves the old
                ' path in place.
                _projektVerwaltung.ProjektDateiname = dco.FileName
                ProjektListe.Add(_projektVerwaltung.ProjektDateiname)
                UpdateProjektMenu()
                NotifyPropertyChanged("IsProjektListe")

                Erfolg = True
            Else
                Erfolg = False
            End If
        Else
            Erfolg = False
        End If

        Return Erfolg
    End Function

#End Region

#Region "   Anlagenplanverwaltung"

    Private Sub MenuAnlagenplanNeu_Click(sender As Object, e As RoutedEventArgs) Handles MenuAnlagenplanNeu.Click
        AnlagenplanNeu()
    End Sub

    Private Sub MenuAnlagenplanSpeichern_Click(sender As Object, e As RoutedEventArgs) Handles MenuAnlagenplanSpeichern.Click
        AnlagenplanSpeichern()
    End Sub

    Private Sub MenuAnlagenplanSpeichernUnter_Click(sender As Object, e As RoutedEventArgs) Handles MenuAnlagenplanSpeichernUnter.Click
        AnlagenplanSpeichernUnter()
    End Sub

    Private Sub MenuAnlagenplanImport_Click(sender As Object, e As RoutedEventArgs) Handles MenuAnlagenplanImport.Click
        AnlagenplanImport()
    End Sub

    Private Sub MenuAnlagenplanPruefungsparameter_Click(sender As Object, e As RoutedEventArgs) Handles MenuAnlagenplanPruefungsparameter.Click
        ' The dialog opens in Konfiguration mode on the window's shared pruefParameter object and
        ' the current project.
        Dim dlg As New dlgPruefung
        dlg.Owner = Me
        dlg.PruefungsParameter = pruefParameter
        dlg.Projekt = _projektVerwaltung.Projekt
        dlg.DialogModus = dlgPruefung.enmDialogModus.Konfiguration
        dlg.ShowDialog()
    End Sub

    Private Sub MenuAnlagenplanInfo_Click(sender As Object, e As RoutedEventArgs) Handles MenuAnlagenplanInfo.Click
        ' AnlagenplanAendern is called only when the info dialog returns True; Update runs either
        ' way.
        If (New AnlagenInfoWindow(_projektVerwaltung, _projektVerwaltung.Projekt.Anlage, True) With {.Owner = Me}).ShowDialog() Then _projektVerwaltung.AnlagenplanAendern(_projektVerwaltung.Projekt.Anlage)
        Update()
    End Sub

    Private Sub MenuAnlagenplanStueckliste_Click(sender As Object, e As RoutedEventArgs) Handles MenuAnlagenplanStueckliste.Click '17.02.2011
        Dim StkWindow As Window = New Formularwesen.StuecklisteSonstige(_projektVerwaltung.Projekt)
        StkWindow.Owner = Me
        StkWindow.ShowDialog()
    End Sub

    Private Sub MenuAnlagenplanVerwaltung_Click(sender As Object, e As RoutedEventArgs) Handles MenuAnlagenplanVerwaltung.Click
        AnlagenVerwaltung()
    End Sub

    Private Sub MenuAnlagenplanGewerbe_Click(sender As Object, e As RoutedEventArgs) Handles MenuAnlagenplanGewerbe.Click '03.04.2014

        ' In the basis version the click is reverted by unchecking the item again, and the plan is
        ' left untouched. Otherwise the new check state is written to the current plan's Gewerbe
        ' flag, but only while a project is loaded.
        If Anwendung.IstBasisversion Then
            Anwendung.HinweisBasisversion()
            MenuAnlagenplanGewerbe.IsChecked = False 'rückgängig machen
            Exit Sub
        End If

        If IstProjektGeladen() Then
            _projektVerwaltung.Projekt.Anlage.Gewerbe = MenuAnlagenplanGewerbe.IsChecked
            Update()
        End If
    End Sub

#End Region

#End Region


    Private Sub ObservableCollection_CollectionChanged(sender As Object, args As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' Column widths of both grid views are refitted on every collection change. The object
        ' data group box is shown only while ObjectInfo has entries.
        AutoResizeGridViewColumns(DirectCast(GridViewProjektInfo.View, GridView))
        AutoResizeGridViewColumns(DirectCast(GridViewObjectInfo.View, GridView))

        If ObjectInfo.Count > 0 Then
            GroupBoxObjektdaten.Visibility = Visibility.Visible
        Else
            GroupBoxObjektdaten.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub PruefenMenuSubButton_Click(sender As Object, e As RoutedEventArgs) Handles SpannungsfallMenuButton.Click, StrombegrenzungMenuButton.Click, MinKurzschlussstromButton.Click, MaxKurzschlussstromButton.Click, AbschaltzeitButton.Click
        ' The five buttons act as one group: all are unchecked first. The clicked one is checked
        ' if its label type differs from the current one; otherwise labels are switched off. Tag
        ' must hold integer text, or Integer.Parse throws.
        Try
            Mouse.OverrideCursor = Cursors.Wait

            Dim button As ToggleButton = DirectCast(e.OriginalSource, ToggleButton)

            SpannungsfallMenuButton.IsChecked = False
            StrombegrenzungMenuButton.IsChecked = False
            MinKurzschlussstromButton.IsChecked = False
            MaxKurzschlussstromButton.IsChecked = False
            AbschaltzeitButton.IsChecked = False

            Dim labelTyp As clsDef.enmLabel = CType(Integer.Parse(button.Tag.ToString()), clsDef.enmLabel)

            ' In a TT network the ta button shows Iausl instead. For example, the first click sets
            ' Iausl. A second click maps ta to Iausl again, finds it equal to the current value,
            ' and switches labels off.
            If labelTyp = clsDef.enmLabel.ta And EditorCustomControl.Net.Param_NetzSystem.Equals("TT") Then
                labelTyp = clsDef.enmLabel.Iausl
            End If

            If EditorCustomControl.Net.NetzZeichnen.LabelTyp <> labelTyp Then
                EditorCustomControl.Net.NetzZeichnen.LabelTyp = labelTyp
                button.IsChecked = True
            Else
                EditorCustomControl.Net.NetzZeichnen.LabelTyp = clsDef.enmLabel.Kein
                button.IsChecked = False
            End If

            EditorCustomControl.Net.NetzBefehle.EventNetzNeuzeichnen()

        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Sub BerechnenMenuSubButton_Click(sender As Object, e As RoutedEventArgs) Handles SpannungAnzeigenMenuButton.Click, StroemeAnzeigenMenuButton.Click, WirkleistungenAnzeigenMenuButton.Click, BlindleistungenAnzeigenMenuButton.Click, DeltaUMenuButton.Click
        ' Works like the test buttons, with one difference: WPF toggles a ToggleButton before
        ' raising Click, so istGewaehlt is the state after the click. That state is restored on
        ' the clicked button after the group is cleared, instead of being derived from the label
        ' comparison.
        Try
            Mouse.OverrideCursor = Cursors.Wait

            Dim button As ToggleButton = DirectCast(e.OriginalSource, ToggleButton)
            Dim istGewaehlt As Boolean = button.IsChecked.Value

            SpannungAnzeigenMenuButton.IsChecked = False
            StroemeAnzeigenMenuButton.IsChecked = False
            WirkleistungenAnzeigenMenuButton.IsChecked = False
            BlindleistungenAnzeigenMenuButton.IsChecked = False
            DeltaUMenuButton.IsChecked = False

            Dim labelTyp As clsDef.enmLabel = CType(Integer.Parse(button.Tag.ToString()), clsDef.enmLabel)

            If EditorCustomControl.Net.NetzZeichnen.LabelTyp <> labelTyp Then
                EditorCustomControl.Net.NetzZeichnen.LabelTyp = labelTyp
            Else
                EditorCustomControl.Net.NetzZeichnen.LabelTyp = clsDef.enmLabel.Kein
            End If

            button.IsChecked = istGewaehlt
            EditorCustomControl.Net.NetzBefehle.EventNetzNeuzeichnen()

        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Sub StackPanelInfoBar_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        ' When the info bar has zero width, the editor is told not to fetch object info; it is
        ' switched back on as soon as the bar has width.
        If StackPanelInfoBar.ActualWidth = 0 Then
            EditorCustomControl.FetchObjectInfo = False
        Else
            EditorCustomControl.FetchObjectInfo = True
        End If
    End Sub

    Private Sub SpannungseinstellungMenuButton_Click(sender As Object, e As RoutedEventArgs) Handles SpannungseinstellungMenuButton.Click
        If EditorCustomControl.Net IsNot Nothing Then
            EditorCustomControl.Net.NetzBefehle.Bearbeiten.Execute(EditorCustomControl.Net.ObjectRoot)
        End If
    End Sub

    Private Sub SelectedItemChangedEditMode(Optional ByVal ParamObjekt As clsDef.IParam = Nothing)
        ' Rebuilds the Bearbeiten menu from the context menu that clsNetzBearbeiten creates for
        ' the canvas. Each item is removed from the context menu before it is added, because a WPF
        ' element can have only one logical parent; adding it while still attached would throw.
        ' NetzBefehle must be a clsNetzBearbeiten for the DirectCast to succeed.
        MenuBearbeiten.Items.Clear() ' Menu Bearbeiten löschen, danach wieder auffüllen
        Dim cm As ContextMenu = DirectCast(Me.EditorCustomControl.Net.NetzBefehle, clsNetzBearbeiten).CreateContextmenu(EditorCustomControl.Canvas)
        If cm IsNot Nothing Then
            While (cm.Items.Count > 0)
                'Lösen erzwingen 
                Dim eintrag As Object = cm.Items.Item(0)
                cm.Items.Remove(eintrag)
                MenuBearbeiten.Items.Add(eintrag)
            End While
        End If
    End Sub

    Private Shadows Sub UndoInfo_Changed(ByRef Info() As Netzeditor.clsDef.stcInfoZeile)
        ' Nothing hides the undo group box and leaves the list empty. An empty array keeps the box
        ' visible with no rows. Otherwise each info row becomes one grid item, in array order.
        UndoInfo.Clear()

        If Info Is Nothing Then
            GroupBoxUndo.Visibility = Visibility.Collapsed
            Exit Sub
        Else
            GroupBoxUndo.Visibility = Visibility.Visible
        End If

        For i As Integer = 0 To Info.Length - 1
            UndoInfo.Add(New clsDef.clsGridViewInfoItem(Info(i).Name, Info(i).Wert, Info(i).Farbe))
        Next
    End Sub

    Private Sub UpdateProjektMenu()
        ' The list is shown in reverse, so its last entry gets number 1. For example, with 3
        ' entries, index 2 becomes "1 ..." and index 0 becomes "3 ...". Underscores are replaced
        ' because WPF reads an underscore in a Header as an access-key marker and would hide it.
        ' The shortened name is for display only; Tag keeps the full path for
        ' MenuProjekt_ProjektLaden_Click.
        MenuProjektliste.Items.Clear()
        Dim Liste As System.Collections.Specialized.StringCollection = ProjektListe.Files
        If Liste Is Nothing Then Exit Sub
        If Liste.Count = 0 Then Exit Sub

        For i As Integer = Liste.Count - 1 To 0 Step -1
            Dim eintrag As New MenuItem
            eintrag.Header = CStr(Liste.Count - i) & " " & _
                            Replace(ProjektListe.GetShortFileName(Liste.Item(i), 50), "_", "-")
            eintrag.Tag = Liste.Item(i)
            AddHandler eintrag.Click, AddressOf MenuProjekt_ProjektLaden_Click
            MenuProjektliste.Items.Add(eintrag)
        Next
    End Sub


End Class
