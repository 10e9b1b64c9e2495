' Manages the lifecycle of a project file and its plans (Anlagen): creating a project from a
' template file, opening and checking a project database, creating or loading a plan into one
' shared clsNetz, and saving with backup copies. The single _netz is shared by the project object,
' the VerteilerplanManager singleton and the main window's editor control. Loading and creating
' follow the same order: fill the net, refresh the plan list, initialise the distributor plans,
' raise AnlagenplanLoaded, then redraw. ProjektDateiname, ProjektDateiname_alt and
' IsProjectConverted decide which backup copies SaveProjektFile makes.
Imports System.IO
Imports System.Windows
Imports Netzeditor
Imports InstromKernel
Imports SyviNor
Imports Verteilerplaene

Public Class clsProjektverwaltung

    ''' <summary>
    ''' Raised in both ErzeugeNeueAnlage and AnlagenplanLaden after the plan list and distributor
    ''' plans are updated, but before the editor is redrawn.
    ''' </summary>
    Public Event AnlagenplanLoaded()

    ''' <summary>
    ''' Created once in the constructor and reused for every new or loaded plan. It is passed to
    ''' Projekt, to VerteilerplanManager and to the editor control.
    ''' </summary>
    Private _netz As clsNetz

    ''' <summary>
    ''' Filled by RefreshAnlagenListe, sorted by designation. While no project is open, refreshing
    ''' skips it and it keeps its earlier content.
    ''' </summary>
    Private _AnlagenListe As List(Of clsAnlage) = New List(Of clsAnlage)

    Public ReadOnly Property Netz As clsNetz
        Get
            Return _netz
        End Get
    End Property

    Private _ProjektDateiname As String
    Property ProjektDateiname As String
        Get
            Return _ProjektDateiname
        End Get
        Set(ByVal value As String)
            ' Every assignment moves the current name into ProjektDateiname_alt. Assigning the
            ' same name twice, as ErzeugeNeuesProjekt does through DateiLaden and again directly,
            ' leaves both properties equal.
            Me.ProjektDateiname_alt = Me.ProjektDateiname
            _ProjektDateiname = value
        End Set
    End Property

    Private _ProjektDateiname_alt As String
    Property ProjektDateiname_alt As String
        Get
            Return _ProjektDateiname_alt
        End Get
        Set(ByVal value As String)
            _ProjektDateiname_alt = value
        End Set
    End Property

    Public ReadOnly Property IstBackupFileGeladen As Boolean
        Get
            ' Compares the current name with the backup name that Anwendung.ProjektBackupFileName
            ' derives from it. The result is true only when the two strings match.
            Return ProjektDateiname = InstromKernel.Anwendung.ProjektBackupFileName(ProjektDateiname)
        End Get
    End Property


    Property Deckblatt As clsDeckblatt
        Get
            Dim retDeckblatt As clsDeckblatt = Nothing
            ' Without an open project the getter returns Nothing. The setter has no such check.
            If clsProjekt.IsOpen Then
                retDeckblatt = Me.Projekt.Deckblatt
            End If
            Return retDeckblatt
        End Get
        Set(ByVal value As clsDeckblatt)
            Me.Projekt.Deckblatt = value
        End Set
    End Property


    Public ReadOnly Property Projekt As clsProjekt
        Get
            ' Each access returns clsProjekt's shared instance, so every member here works on the
            ' same project object.
            Return clsProjekt.GetInstance
        End Get
    End Property


    Public Property IsProjectConverted As Boolean
    Public DialogImportprotokoll As dlgImportProtokoll


    ''' <summary>
    ''' Erzeugt eine neue Instanz von clsProjektverwaltung
    ''' </summary>
    Public Sub New()
        _netz = New clsNetz
    End Sub

    ''' <summary>
    ''' Erzeugt eine neue Anlage
    ''' </summary>
    Public Sub ErzeugeNeueAnlage()

        ' Erzeuge eine neue Anlage
        _netz.Neu()

        ' Anlage Schablone
        Projekt.Anlage = New clsAnlage With {
            .AnlagenID = 0,
            .ProjektID = 0,
            .Bezeichnung = Anwendung.Translate("Unbenannt"),
            .Erstellt = Now,
            .Gespeichert = Date.Now
        }

        ' For a new plan, the distributor plans start empty for the fresh net instead of being
        ' read from the database. This runs after _netz.Neu so they attach to the cleared net.
        InitVerteilerplaene(True, Projekt.DB, Me._netz)

        ' Anlagenliste aktualisieren
        Me.RefreshAnlagenListe()

        RaiseEvent AnlagenplanLoaded()

        ' Netz neu zeichnen
        Zeichnen(_netz)
    End Sub

    ''' <summary>
    ''' Anlagenplan laden
    ''' </summary>
    ''' <param name="ProjektID">ID des zu ladenden Anlagenplans</param>
    ''' <returns></returns>
    Public Function AnlagenplanLaden(ByVal ProjektID As Integer) As Boolean
        ' Uses the current project's own database.
        Return AnlagenplanLaden(ProjektID, Projekt.DB)
    End Function

    Public Function AnlagenplanLaden(ByVal ProjektID As Integer, ByVal DB As clsDatabase) As Boolean
        ' The cursor is saved before Try and restored in Finally, so the wait cursor is reset even
        ' when loading throws.
        Dim window = Application.Current.MainWindow
        Dim oldCursor As Input.Cursor = window.Cursor
        Try
            window.Cursor = Input.Cursors.Wait
            AppError.ResetErrorCounter()
            ' Any import protocol dialog left open from an earlier load is closed before the new
            ' load starts.
            If DialogImportprotokoll IsNot Nothing Then
                DialogImportprotokoll.Close()
            End If

            ' An incomplete load only shows a notice. The list refresh, distributor plans, event
            ' and redraw still run, and the return value comes from Zeichnen, so the method can
            ' return True after this warning.
            If Not Projekt.AnlagenplanLaden(ProjektID, _netz, DB) Then
                Anwendung.Hinweis(Anwendung.Translate("Fehler beim Laden der Anlage. Die Daten sind nicht vollständig!"), "", MessageBoxButton.OK, Nothing)
            End If

            ' Anlagenliste aktualisieren
            Me.RefreshAnlagenListe()
            ' Distributor plans are read from the same DB passed in, after the net has been
            ' filled.
            InitVerteilerplaene(False, DB, Me._netz)
            ' Event auslösen: neues Projekt geladen
            RaiseEvent AnlagenplanLoaded()

            ' Netz neu zeichnen


            Return Zeichnen(_netz)

        Catch ex As Exception
            ' Any exception is reported and the method returns False. Finally still restores the
            ' cursor.
            AppError.Message(ex, False)
            Return False
        Finally
            window.Cursor = oldCursor
        End Try
      
    End Function

    Private Sub InitVerteilerplaene(ByVal neueAnlage As Boolean, ByVal DBSource As clsDatabase, anlagenplan As clsNetz)
        ' Both branches first release the manager's current plans, then either start empty or load
        ' from DBSource for the given net.
        VerteilerplanManager.Instance.Release()
        If neueAnlage Then
            VerteilerplanManager.Instance.InitNeueAnlage(anlagenplan)
        Else
            VerteilerplanManager.Instance.LoadFromDB(DBSource, anlagenplan)
        End If
    End Sub

    ''' <summary>
    ''' Neue Projekt-Datei anlegen
    ''' </summary>
    ''' <param name="dateiBasis"></param>
    ''' <param name="dateiName"></param>
    ''' <returns></returns>
    Public Function ErzeugeNeuesProjekt(ByVal dateiBasis As String, ByVal dateiName As String) As Boolean
        Try
            ' An open project DB is closed before the template is copied over dateiName with
            ' overwrite allowed.
            If Projekt.IsOpen Then
                Projekt.CloseProjektDB()
            End If

            File.Copy(dateiBasis, dateiName, True)

            ' Zeitstempel einstellen
            File.SetCreationTime(dateiName, Now)
            ' File.Copy keeps the template's last write time, so all three timestamps are reset to
            ' now.
            File.SetLastWriteTime(dateiName, Now)
            File.SetLastAccessTime(dateiName, Now)

            ' Creation stops with False if the file check or opening fails.
            If Not DateiLaden(dateiName) Then
                Return False
            End If

            ' DateiLaden hands this flag to clsProjektDB.Pruefen. It is cleared here so the first
            ' save of the new file does not ask for a conversion backup.
            Me.IsProjectConverted = False

            ' ProjektDatei und Projektpfad aktualisieren
            Me.ProjektDateiname = dateiName

            ' neue Projekt-ID
            Projekt.NeueIdentifikation()


            ' Deckblatt erzeugen
            Projekt.Deckblatt = New clsDeckblatt

            ' Sets the project path from the final file name; DateiLaden already set it from the
            ' same name.
            Anwendung.Projektpfad = Path.GetDirectoryName(Me.ProjektDateiname)

            ' The empty plan is created last, so the net, distributor plans, list and drawing
            ' belong to the new file.
            Me.ErzeugeNeueAnlage()
            Return True
        Catch ex As Exception
            ' The Catch has no Return, so the function ends with the Boolean default False after
            ' the message is shown.
            Anwendung.Fehler(Anwendung.Translate("Datenbank konnte nicht geöffnet werden."), ex.Message, MessageBoxButton.OK, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Projekt-DB laden, Metadaten lesen und Anlagenplan zeichnen
    ''' </summary>
    ''' <param name="Dateiname"></param>
    ''' <returns></returns>
    Public Function DateiLaden(ByVal Dateiname As String) As Boolean
        Try
            ' The name is set before the check. A rejected file therefore still becomes
            ' ProjektDateiname, and the previous name moves to ProjektDateiname_alt.
            Me.ProjektDateiname = Dateiname
            ' The project path, editor net, project DB and cover sheet are set up only when the
            ' check passes.
            If clsProjektDB.Pruefen(Me.ProjektDateiname, Me.IsProjectConverted) Then
                Anwendung.Projektpfad = Path.GetDirectoryName(Me.ProjektDateiname)
                Try
                    ' Gives the editor the shared net. A failure here is ignored and the load
                    ' continues.
                    CType(Anwendung.Hauptfenster, MainWindow).EditorControl.Net = Netz

                Catch ex As Exception
                    ' Keine Nachricht im Fehlerfall, denn es handelt sich dann um ein leeres Projekt ohne Anlagen
                End Try
                Projekt.OpenTempProjektDB(Me.ProjektDateiname)
                Projekt.DeckblattLesen()

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Liste aller Anlagen des Projekts
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property AnlagenNachBezeichnung As List(Of clsAnlage)
        Get
            Return _AnlagenListe
        End Get
    End Property


    Public Sub RefreshAnlagenListe()
        If clsProjekt.IsOpen Then
            ' Skipped when no project is open.
            Projekt.AnlagenListe(_AnlagenListe, clsAnlage.enmSortierNach.Bezeichnung)
        End If
    End Sub

    Public Function AnlagenZuletztGespeichert() As List(Of clsAnlage)
        ' A new list on each call, sorted by last save time. It is empty when no project is open.
        Dim alist As List(Of clsAnlage) = New List(Of clsAnlage)
        If clsProjekt.IsOpen Then
            Projekt.AnlagenListe(alist, clsAnlage.enmSortierNach.ZuletztGespeichert)
        End If
        Return alist
    End Function

   
    Public Sub InfoDialogDemoversion()
        ' The info window is shown without blocking and is owned by the main window.
        Dim dlgInfoWindow As dlgInfo = New dlgInfo(False) With {.Owner = Application.Current.MainWindow}
        dlgInfoWindow.Show()
    End Sub

    Public Sub SaveProjektFile(ByVal ProjektDateiname_alt As String, ByVal ProjektDateiname_neu As String)
        Dim doSave As Boolean = False
        Dim createBackupFile As Boolean = False
        ' For C:\P\Haus.mdb the conversion backup is C:\P\Haus.convert.<Extension_BackupFile>.
        Dim BackupFileNameExtension As String = ".convert." & Anwendung.Extension_BackupFile
        ' If the file is not converted, it is saved without asking. If it is converted and saved
        ' under the same name, the user is asked first: No saves nothing and the flag stays set.
        ' If it is converted and saved under a new name, it is saved without a conversion backup.
        If Not IsProjectConverted Then
            doSave = True
        Else
            ' UCase makes the comparison ignore case, so "C:\P\Haus.mdb" and "c:\p\HAUS.MDB" count
            ' as the same file.
            If UCase(ProjektDateiname_alt) = UCase(ProjektDateiname_neu) Then
                If Anwendung.Rueckfrage("Das Format der Projektdatei wird an die aktuelle syleTra-Version angepasst. Die Projektdatei" & vbCrLf & _
                                        "kann dann nicht mehr mit älteren Versionen des Programms geöffnet werden. Deshalb wird im" & vbCrLf & _
                                        "Projektordner eine Sicherung der alten Projektdatei mit der Endung " & BackupFileNameExtension & " gespeichert. " & vbCrLf & vbCrLf & "Fortfahren?", "", MessageBoxButton.YesNo, Nothing) = MessageBoxResult.Yes Then
                    createBackupFile = True
                    doSave = True
                End If
            Else
                doSave = True
            End If
        End If
        If doSave Then
            If createBackupFile Then
                ' Overwrites any earlier conversion backup in the project folder.
                File.Copy(ProjektDateiname_alt, Path.GetDirectoryName(ProjektDateiname_alt) + "\" + Path.GetFileNameWithoutExtension(ProjektDateiname_alt) + BackupFileNameExtension, True)
            End If
            ' For an in-place save, the old file is also copied to its ProjektBackupFileName
            ' before Projekt.SaveProjektFile runs. A save under a new name makes no such copy.
            If UCase(ProjektDateiname_alt) = UCase(ProjektDateiname_neu) Then
                File.Copy(ProjektDateiname_alt, Anwendung.ProjektBackupFileName(ProjektDateiname_alt), True)
            End If
            Projekt.SaveProjektFile()
            ' Cleared after every save, so later saves in the session no longer ask.
            Me.IsProjectConverted = False
        End If
    End Sub
    ''' <summary>
    ''' Anlagenplan speichern
    ''' </summary>
    ''' <param name="Anlage">Anlage bzw. Anlagenplan, der gespeichert werden soll. Bei Nothing, wird die aktuelle Anlage gespeichert</param>
    ''' <param name="SpeichernUnter">Dialog "Speichern unter soll aufgerufen werden"</param>
    ''' <returns></returns>
    Public Function AnlagenplanSpeichern(ByVal SpeichernUnter As Boolean, Optional ByVal Anlage As clsAnlage = Nothing) As Boolean
        Dim Rueckgabe As Boolean
        ' Anlage sichern
        If Anlage Is Nothing Then
            ' With Anlage Nothing, the existing plan is saved; otherwise the net is saved under
            ' the given Anlage.
            Rueckgabe = Projekt.VorhandenenAnlagenplanSpeichern(_netz, True)
        Else
            Rueckgabe = Projekt.AnlagenplanSpeichernUnter(Anlage, _netz, True)
        End If

        ' Anlagenliste aktualisieren
        Me.RefreshAnlagenListe()

        If Rueckgabe Then
            ' Distributor plans are saved only if the plan save succeeded, and their result
            ' becomes the return value.
            Rueckgabe = VerteilerplanManager.Instance.SaveToDB(Projekt.DB)
        End If

        ' The demo notice appears whether or not saving succeeded.
        If Anwendung.IsValidDemo Then
            InfoDialogDemoversion()
        End If
        If Rueckgabe Then
            ' The caller must already have set ProjektDateiname to the new file. For example,
            ' after C:\A.mdb then C:\B.mdb, the call passes A and B, the names differ, and no
            ' backup copy is made.
            If SpeichernUnter Then
                SaveProjektFile(ProjektDateiname_alt, ProjektDateiname)
            Else
                SaveProjektFile(ProjektDateiname, ProjektDateiname)
            End If
        End If

        Return Rueckgabe
    End Function

    ''' <summary>
    ''' erkärt die aktuelle Anlage als gelöscht
    ''' </summary>
    ''' <param name="anlage"></param>
    ''' <returns></returns>
    Public Function AnlagenplanLoeschen(ByVal anlage As clsAnlage) As Boolean
        'Netz als gelöscht deklarieren 
        Dim Rueckgabe As Boolean
        ' The delete result is returned, but the file is saved and the list refreshed either way.
        Rueckgabe = Projekt.AnlageLoeschen(anlage.ProjektID, anlage.AnlagenID)
        Me.SaveProjektFile(ProjektDateiname, ProjektDateiname)
        Me.RefreshAnlagenListe()
        Return Rueckgabe
    End Function

    Public Function AnlagenplanAendern(ByVal anlage As clsAnlage) As Boolean
        Dim Rueckgabe As Boolean
        ' As with deleting, the file is saved and the list refreshed whatever the update returns.
        Rueckgabe = Projekt.AnlageUpdate(anlage)

        Me.SaveProjektFile(ProjektDateiname, ProjektDateiname)
        Me.RefreshAnlagenListe()
        Return Rueckgabe

    End Function

#Region "Zeichnen"

    ''' <summary>
    ''' zeichnet den Netzeditor neu
    ''' </summary>
    ''' <param name="Netz"></param>
    ''' <returns></returns>
    Private Function Zeichnen(ByVal Netz As clsNetz) As Boolean
        Try
            ' Redraws the main window's editor control, to which DateiLaden assigns _netz. Any
            ' exception, including a failed cast, is reported and gives False.
            CType(Anwendung.Hauptfenster, MainWindow).EditorControl.NetzZeichnen()
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try

    End Function

#End Region

End Class
