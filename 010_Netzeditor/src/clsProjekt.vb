' Keeps one shared project object that holds the current plant (Anlage), its cover sheet and the
' database of the open project. The project is edited through a temporary copy of the project
' file: OpenTempProjektDB opens that copy, and SaveProjektFile closes it, copies it over the
' project file and opens it again. AnlagenplanLaden reads all network objects into a dictionary
' keyed by object ID, links their connections and then lets each object load its own data. Saving
' goes the other way: a recursive walk over the network fills a dictionary, the plant and its
' voltage-drop data are written, and the old objects of the plant are replaced. The project file
' name is Shared, so the open or closed state is the same for the whole process.
Imports SyviNor, InstromKernel

''' <summary>Universelle Daten zu einem Projekt (Schutzanforderungsanalyse)</summary>
Public Class clsProjekt

#Region "Eigenschaften"
    Private _Deckblatt As clsDeckblatt

    ''' <summary>
    ''' The getter creates an empty cover sheet on first read, and again after it was set to
    ''' Nothing, so callers never receive Nothing.
    ''' </summary>
    Public Property Deckblatt() As clsDeckblatt
        Get
            If _Deckblatt Is Nothing Then _Deckblatt = New clsDeckblatt
            Return _Deckblatt
        End Get
        Set(ByVal value As clsDeckblatt)
            _Deckblatt = value
        End Set
    End Property

    Private _Anlage As clsAnlage
    ''' <summary>
    ''' Like Deckblatt, the getter never returns Nothing; ProjektID and the parts-list methods read
    ''' AnlagenID and ProjektID through it without a null check.
    ''' </summary>
    Public Property Anlage() As clsAnlage
        Get
            If _Anlage Is Nothing Then
                _Anlage = New clsAnlage
            End If
            Return _Anlage
        End Get
        Set(ByVal value As clsAnlage)
            _Anlage = value
        End Set
    End Property

    ''' <summary>
    ''' The database belongs to the instance, while the project file name below is Shared across all
    ''' instances.
    ''' </summary>
    Public DB As New clsDatabase         'Die für das Projekt genutzte Datenbank
    Private Shared _ProjektDateiname As String

    Public Shared Property ProjektDateiname() As String
        Get
            Return _ProjektDateiname
        End Get
        Set(ByVal value As String)
            _ProjektDateiname = value
        End Set
    End Property

    Private Shared _Instance As clsProjekt

    ''' <summary>Einziege Instanze der Klasse clsProjekt (Singelton)</summary>
    Public Shared ReadOnly Property GetInstance() As clsProjekt
        Get
            ' Created on first access; after that every caller gets the same instance and
            ' therefore the same DB and Anlage.
            If _Instance Is Nothing Then _Instance = New clsProjekt
            Return _Instance
        End Get
    End Property

    ''' <summary>True, sobald eine Projekdatei geöffnet wurde.</summary>
    Public Shared ReadOnly Property IsOpen() As Boolean
        Get
            ' Does not ask DB.IsOpen; only the instance and a non-empty file name count, and
            ' CloseProjektDB clears the name so this turns False.
            Return ((_Instance IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(ProjektDateiname)))
        End Get
    End Property

#End Region

#Region "Temporäre Datendatei verwalten"

    Public Function OpenTempProjektDB(ByVal DateiName As String) As Boolean
        ' The name is stored before the open attempt, so it keeps the new value even when DB.Open
        ' fails.
        ProjektDateiname = DateiName
        ' Only the temporary file derived from the project name is opened, never the project file
        ' itself.
        Return DB.Open(Anwendung.ProjektTempFileName(ProjektDateiname), Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, False, False)
    End Function

    Public ReadOnly Property ProjektID() As Integer
        Get
            Return Anlage.ProjektID
        End Get
    End Property
    Public Sub CloseProjektDB()
        ' Close and the finalizer wait run only for an open database, but the file name is cleared
        ' in every case.
        If DB IsNot Nothing AndAlso DB.IsOpen Then
            DB.Close()
            WarteAufClose()
        End If
        ProjektDateiname = Nothing
    End Sub

    Public Function SaveProjektFile() As Boolean
        If DB IsNot Nothing AndAlso DB.IsOpen Then
            DB.Close()
            WarteAufClose()
        End If
        ' Overwrites the project file with the temporary copy; there is no Try here, so a failed
        ' copy reaches the caller and leaves the database closed.
        System.IO.File.Copy(Anwendung.ProjektTempFileName(ProjektDateiname), ProjektDateiname, True)
        ' The temporary copy is opened again so editing can go on after the save.
        Return OpenTempProjektDB(ProjektDateiname)
    End Function

    ''' <summary>
    ''' Save-as for the data file: the old temporary copy is copied to the temporary name of the new
    ''' file and opened. An empty old name returns False without changing anything.
    ''' </summary>
    Function NeueProjektDatenbank(ByVal Dateiname_old As String, ByVal Dateiname_new As String) As Boolean
        Try
            If Dateiname_old <> "" Then
                Dim Datei_old As String = Anwendung.ProjektTempFileName(Dateiname_old)
                Dim Datei_new As String = Anwendung.ProjektTempFileName(Dateiname_new)
                CloseProjektDB()
                ' Runs even when CloseProjektDB found no open database.
                WarteAufClose()
                ' When both names lead to the same temporary file there is nothing to copy, and
                ' File.Copy onto its own path would fail.
                If Datei_old <> Datei_new Then
                    IO.File.Copy(Datei_old, Datei_new, True)
                End If
                If OpenTempProjektDB(Dateiname_new) Then
                    ' The project directory only follows the new file when opening it succeeded.
                    Anwendung.Projektpfad = IO.Path.GetDirectoryName(Dateiname_new)
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Private Sub WarteAufClose()
        ' A forced collection and the finalizer wait make released database objects finish their
        ' finalizers before the file is copied or opened again.
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
#End Region

#Region "Daten einer neuen Anlage setzen"

    Sub NeueIdentifikation()
        Anlage.Erstellt = Now
        ' A new plant starts with equal creation and save timestamps.
        Anlage.Gespeichert = Anlage.Erstellt
    End Sub

    Function DeckblattLesen() As Boolean
        Return clsDeckblatt.LeseDeckblatt(DB, Deckblatt)
    End Function

    Function DeckblattSpeichern() As Boolean
        Return clsDeckblatt.UpdateDeckblatt(DB, Deckblatt, Anlage)
    End Function
#End Region

#Region "Manuelle Stückliste verwalten"

    'Stückliste verwalten
    ''' <summary>Stückliste aus der Datenbank einlesen</summary>
    Function GetStueckliste(ByVal liste As ObjectModel.ObservableCollection(Of ManuelleStueckliste)) As Boolean
        Dim ret As Boolean = False
        Try
            ' The list is emptied first, so a plant without an ID (AnlagenID 0 or less) or an
            ' exception leaves it empty and returns False.
            liste.Clear()
            If Anlage.AnlagenID > 0 Then
                ret = clsProjektDB.LeseStuecklisten(DB, Anlage.AnlagenID, liste)
            End If
            Return ret
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>Neue led-Baugruppe in die MSL einfügen</summary>
    Function SpeichereStueckliste(ByVal Stueckliste As ManuelleStueckliste) As Boolean
        Try
            ' Stored under the ID of the current plant.
            Return clsProjektDB.InsertStueckliste(DB, Anlage.AnlagenID, Stueckliste)
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    Function BearbeiteStueckliste(ByVal Stueckliste As ManuelleStueckliste) As Boolean
        Try
            Return clsProjektDB.UpdateStueckliste(DB, Anlage.AnlagenID, Stueckliste)
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    Function LoescheStueckliste(ByVal Stueckliste As ManuelleStueckliste) As Boolean
        Try
            ' Only the entry is passed; the plant ID is not part of the delete call.
            Return clsProjektDB.DeleteStueckliste(DB, Stueckliste)
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

#End Region

#Region "Anlagen verwalten"

    ''' <summary>
    ''' Alle, Kein and Import have no character code; GetAdresseTypID throws for them.
    ''' </summary>
    Enum enmAdressTyp
        Eigentuemer
        Installateur
        Kontrollorgan
        Stromkunde
        Verwaltung
        Alle
        Kein
        Import
        Unbekannt
    End Enum

    Structure stcAdresse
        Dim Typ As enmAdressTyp
        Dim Name1, Name2 As String
        Dim Strasse, Hausnummer, Land As String
        Dim PLZ, Ort As String
        Dim Identnummer As String
        Dim Telefon, Telefax, Mobiltelefon, EMail As String
    End Structure

    ''' <summary>
    ''' Maps a type to its one-letter code, e.g. Installateur gives "I" and Unbekannt a space; Alle,
    ''' Kein and Import throw ArgumentException.
    ''' </summary>
    Public Shared Function GetAdresseTypID(ByVal AdressTyp As enmAdressTyp) As Char
        Select Case AdressTyp
            Case enmAdressTyp.Eigentuemer : Return "E"c
            Case enmAdressTyp.Installateur : Return "I"c
            Case enmAdressTyp.Kontrollorgan : Return "K"c
            Case enmAdressTyp.Stromkunde : Return "S"c
            Case enmAdressTyp.Verwaltung : Return "V"c
            Case enmAdressTyp.Unbekannt : Return " "c
            Case Else : Throw New ArgumentException("Unbekannter Adresstyp")
        End Select
    End Function

    ''' <summary>
    ''' Reverse of GetAdresseTypID for the five letters only; the space produced for Unbekannt is
    ''' not mapped back and throws.
    ''' </summary>
    Public Shared Function GetAdresseTyp(ByVal AdressTypID As Char) As enmAdressTyp
        Select Case AdressTypID
            Case "E"c : Return enmAdressTyp.Eigentuemer
            Case "I"c : Return enmAdressTyp.Installateur
            Case "K"c : Return enmAdressTyp.Kontrollorgan
            Case "S"c : Return enmAdressTyp.Stromkunde
            Case "V"c : Return enmAdressTyp.Verwaltung
            Case Else : Throw New ArgumentException("Unbekannter Adresstyp")
        End Select
    End Function

    Function AnlagenListe(ByVal Anlagen As List(Of clsAnlage), ByVal SortiertNach As clsAnlage.enmSortierNach) As Boolean
        ' Fills the given list and also passes the current plant along.
        Return clsAnlage.AnlagenListe(DB, Anlage, Anlagen, SortiertNach)
    End Function

    Function AnlageUpdate(ByVal Anlage As clsAnlage) As Boolean
        ' The parameter hides the property, so Me.Anlage names the current plant; it is replaced
        ' only when the saved plant has the same ID, keeping it current.
        If clsAnlage.UpdateAnlage(DB, Anlage) Then
            If Me.Anlage.AnlagenID = Anlage.AnlagenID Then
                Me.Anlage = Anlage
            End If
            Return True
        Else
            Return False
        End If
    End Function

    Function AnlageLoeschen(ByVal ProjektID As Integer, ByVal AnlagenID As Integer) As Boolean
        Dim Ret As Boolean = clsAnlage.DeleteAnlage(DB, ProjektID, AnlagenID)
        ' When the deleted project is the current one, the current plant is reset to defaults
        ' instead of keeping the deleted data.
        If Ret AndAlso ProjektID = Me.Anlage.ProjektID Then
            clsAnlage.Vorgaben(Me.Anlage)
        End If
        Return Ret
    End Function

    Function LeseAnzahlElemente(ByRef Anlage As clsAnlage, ByVal ClassID As clsDef.enmClassID, ByRef AnzahlElemente As Integer) As Boolean
        Return clsAnlage.LeseAnzahlElemente(DB, Anlage, ClassID, AnzahlElemente)
    End Function

#End Region

#Region "Netzplan laden,speichern"

    ''' <summary>Anlage mit allen Elementen aus der DB lesen.</summary>
    Function AnlagenplanLaden(ByVal ProjektId As Integer, ByVal Netz As clsNetz, ByVal DB As clsDatabase) As Boolean
        Try
            ' Project ID 0 returns at once without touching the network or the current plant.
            If ProjektId = 0 Then Return False
            ' The DB parameter hides the field, so loading can read from a database other than the
            ' open project database.
            Dim AnlagenID As Integer = clsAnlage.GetAnlagenID(DB, ProjektId)
            Dim ret As Boolean
            ' A negative plant ID from GetAnlagenID leads to default values and False.
            If AnlagenID >= 0 Then
                ' A fresh plant object replaces the current one before its data is read.
                Me.Anlage = New clsAnlage
                Me.Anlage.AnlagenID = AnlagenID
                Me.Anlage.ProjektID = ProjektId
                ret = clsAnlage.LeseAnlage(DB, Me.Anlage)
                If ret Then ret = Laden(Me.Anlage, Netz, DB)
            Else
                clsAnlage.Vorgaben(Me.Anlage)
                ret = False
            End If
            ' Reset on success and on failure, so the freshly loaded network is not marked as
            ' changed.
            Netz.NetzBefehle.Changed = False
            Return ret

        Catch ex As Exception
            AppError.Message(ex)
            ' On any exception the current plant falls back to defaults as well.
            clsAnlage.Vorgaben(Me.Anlage)
            Return False
        End Try
    End Function

    ''' <summary>Anlageninitialisierung:
    ''' Titelliste und Spannungsfallberechnung wird aus der DB geladen.</summary>
    Private Function InitVerbraucherTitelliste() As Boolean
        Dim VerbrauchrDB As Verbraucher.clsVerbraucherDB = Nothing
        Try
            ' The consumer database is opened only to build the title list and is closed in
            ' Finally whether or not that works.
            VerbrauchrDB = New Verbraucher.clsVerbraucherDB(Anwendung.VerbraucherDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, "DE", True)
            VerbrauchrDB.InitTiteliste()
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            If VerbrauchrDB IsNot Nothing Then VerbrauchrDB.Close()
        End Try
    End Function

    ''' <summary>Netzobjekte mit allen Elementen aus der DB lesen.</summary>
    Private Function Laden(ByVal Anlage As clsAnlage, ByVal Netz As clsNetz, ByVal DB As clsDatabase) As Boolean
        Try
            Dim dictObjekte As New Dictionary(Of Integer, clsObjekt)
            ' Most step failures are counted instead of ending the load; the count later forces a
            ' model check.
            Dim Fehler As Integer = 0
            Dim RootID As Integer
            If Not clsProjektDB.RootIDEinlesen(Anlage, DB, Netz, RootID) Then Return False

            'Netz initialisieren
            Netz.Reset()

            If Not clsProjektDB.ObjekteEinlesen(DB, Netz, dictObjekte) Then
                ' A failed object read still leaves the network with a root object.
                If Netz.ObjectRoot Is Nothing Then Netz.Create()
                Return False
            End If
            ' If the root ID is not among the read objects the indexer throws, and Catch turns
            ' that into False.
            Netz.ObjectRoot = dictObjekte(RootID)

            If Not clsProjektDB.NetzdatenEinlesen(Anlage.AnlagenID, DB, Netz) Then Fehler += 1

            'Verbindungsobjekte (außerhalb der Instroms) verbinden
            If Not clsProjektDB.VerbindungenDefinieren(DB, Netz, dictObjekte) Then Fehler += 1

            'Verschaltungsobjekte einlesen
            If Not clsProjektDB.VerschaltungenEinlesen(DB, Netz, dictObjekte) Then Fehler += 1

            'Zweigobjekte einlesen
            If Not clsProjektDB.ZweigobjekteEinlesen(DB, Netz, dictObjekte) Then Fehler += 1

            'Access-Kabeldatenbank öffnen (zweimalig öffnen stört nicht, wird akzeptiert)
            If Not clsProjektDB.OpenKabelDB() Then Fehler += 1

            'Access-Verbraucherdatenbank öffnen falls noch nicht geöffnet
            If Verbraucher.clsVerbraucherDB.Titelliste Is Nothing Then InitVerbraucherTitelliste()

            'Objekte, speziell diejenigen Objekte mit abhängigen Objekten und in der Hierarchie höher sind, zuerst laden.
            For Each objPair As KeyValuePair(Of Integer, clsObjekt) In dictObjekte
                ' Only objects that implement ILoadSave load data; a Baustromverteiler also takes
                ' its dependent objects from the dictionary, and only after its own load
                ' succeeded.
                If TypeOf (objPair.Value) Is clsObjekt.ILoadSave Then
                    If DirectCast(objPair.Value, clsObjekt.ILoadSave).Load(DB) Then
                        If TypeOf (objPair.Value) Is clsBaustromverteiler Then
                            If Not DirectCast(objPair.Value, clsBaustromverteiler).ObjekteLaden(dictObjekte) Then
                                Fehler += 1
                            End If
                        End If
                    Else
                        Fehler += 1
                    End If
                End If
            Next

            'Objekte, die abhängige Objekte besitzen aktualisieren
            For Each objPair As KeyValuePair(Of Integer, clsObjekt) In dictObjekte
                ' Separate second pass, so every dependent object has been loaded before a
                ' Baustromverteiler refreshes its status.
                If TypeOf (objPair.Value) Is clsBaustromverteiler Then
                    objPair.Value.RefreshStatus()
                End If
            Next

            'Liste importierter und entfernter Einträge einlesen
            clsProjektDB.ImportProtokollEintraege(DB, Netz, Anlage)

            ' The model check runs only when configured or after a load error; loading succeeds
            ' only when CheckModell finds no error.
            If Anwendung.Programm.CheckModell OrElse Fehler > 0 Then Return Netz.CheckModell(Nothing)
            Return True

        Catch ex As Exception
            AppError.Message(ex)
            Return False
        Finally
            ' Runs on every exit, including the early return before OpenKabelDB was reached.
            clsProjektDB.CloseKabelDB()
        End Try
    End Function

    ''' <summary>
    ''' The ByRef dictionary is always replaced by a new one. Duplicate IDs or a failed call of
    ''' InsertVerbVerschZweigobj with True mark the plan as inconsistent; with Rueckfrage the user
    ''' may stop the save, without it the save goes on.
    ''' </summary>
    Private Function Erstelle_und_pruefe_Objekte(ByVal Netz As clsNetz, ByRef dictObjekte As Dictionary(Of Integer, clsObjekt), ByVal Rueckfrage As Boolean) As Boolean
        Try
            dictObjekte = New Dictionary(Of Integer, clsObjekt)
            Dim DoppelteObjekte As Boolean

            'Liste aller Netzobjekte aufbauen
            If ObjektListeErstllen(Netz, dictObjekte, DoppelteObjekte) Then
                'Konsistenz überprüfen 
                If DoppelteObjekte OrElse Not clsProjektDB.InsertVerbVerschZweigobj(DB, Netz, dictObjekte, True) Then
                    If Rueckfrage Then
                        If Anwendung.Rueckfrage("Dieser Netzplan ist inkonsistent. Das Speichern kann zu Datenverlust führen! Soll dieser Netzplan dennoch gespeichert werden?", "", System.Windows.MessageBoxButton.YesNo, Nothing) = System.Windows.MessageBoxResult.No Then
                            Return False
                        End If
                    End If
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>Anlage und alle Elemente in der DB aktualisieren. Speichern unter.</summary>
    Function VorhandenenAnlagenplanSpeichern(ByVal Netz As clsNetz, Optional ByVal Rueckfrage As Boolean = True) As Boolean
        Try
            Dim dictObjekte As Dictionary(Of Integer, clsObjekt) = Nothing
            If Erstelle_und_pruefe_Objekte(Netz, dictObjekte, Rueckfrage) Then
                If Not clsAnlage.UpdateAnlage(DB, Me.Anlage) Then Throw New Exception("Fehler beim UpdateAnlage")
                Me.DeckblattSpeichern()
                If Not clsProjektDB.UpdateSpgFall(Me.ProjektID, DB, Netz) Then Throw New Exception("Fehler beim UpdateSpgFall")
                Netz.NetzBefehle.Changed = False
                If Me.Anlage.AnzahlLoeschenImportEintrage > 0 Then
                    clsProjektDB.ImportProtokollAktualisieren(DB, Me.Anlage)
                End If
                Return Me.InsertData(DB, Netz, dictObjekte)

            Else
                Return False
            End If
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The current plant is switched to the passed plant first, so DeckblattSpeichern and the later
    ''' steps work on it; unlike the update path, failures here return False directly.
    ''' </summary>
    Function AnlagenplanSpeichernUnter(ByVal Anlage As clsAnlage, ByVal Netz As clsNetz, Optional ByVal Rueckfrage As Boolean = True) As Boolean
        Try
            Dim dictObjekte As Dictionary(Of Integer, clsObjekt) = Nothing
            If Erstelle_und_pruefe_Objekte(Netz, dictObjekte, Rueckfrage) Then
                Me.Anlage = Anlage
                If Not clsAnlage.InsertAnlage(DB, Anlage) Then Return False
                ' Reads the newly inserted plant back from the database; the result is not
                ' checked.
                clsAnlage.LeseAnlage(DB, Anlage)
                Me.DeckblattSpeichern()
                If Not clsProjektDB.InsertSpgFall(Anlage, DB, Netz) Then Return False
                Netz.NetzBefehle.Changed = False
                If Anlage.AnzahlLoeschenImportEintrage > 0 Then
                    clsProjektDB.ImportProtokollAktualisieren(DB, Anlage)
                End If
                Return Me.InsertData(DB, Netz, dictObjekte)

            Else
                Return False
            End If
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each step stops the save with False. Objects and links are inserted first; only then are the
    ''' old objects of the plant deleted and all objects saved.
    ''' </summary>
    Private Function InsertData(ByVal DB As clsDatabase, ByVal Netz As clsNetz, ByVal dictObjekte As Dictionary(Of Integer, clsObjekt)) As Boolean
        Try
            'Alle Objekte in von Oberobjekt zu Unter- und entfernten Objekten eintragen
            If Not clsProjektDB.InsertObjekte(DB, Netz, dictObjekte) Then Return False

            'Netzverbindungen der Objekt und Verbindungsobjekte speichern
            If Not clsProjektDB.InsertVerbVerschZweigobj(DB, Netz, dictObjekte, False) Then Return False

            'Bisherige Objekte der Anlage löschen
            If Not clsProjektDB.DeleteAllObjects(DB, Netz.AnlagenID) Then Return False

            'Objekte und Verbindungen speichern
            If Not clsProjektDB.SaveAllObjects(DB, dictObjekte) Then Return False

            Return True

        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only valid during ObjektListeErstllen: the recursion callback has no dictionary parameter,
    ''' so the target dictionary and the duplicate flag are passed through these fields.
    ''' </summary>
    Private _dictObjekte As Dictionary(Of Integer, clsObjekt)
    Private _DoppelteObjekte As Boolean
    ''' <summary>
    ''' Recursion callback: a Baustromverteiler adds its dependent objects before itself. A
    ''' duplicate ID makes Add throw, which sets the duplicate flag and writes a log entry. The
    ''' callback always returns True and never sets abbrechen, so the walk goes on over the whole
    ''' network.
    ''' </summary>
    Private Function AddObjekt(ByVal Objekt As clsObjekt, _
                               ByVal Level As Short, _
                               ByVal param As Object, _
                               ByRef abbrechen As Boolean) As Boolean

        Try
            If TypeOf Objekt Is clsBaustromverteiler Then
                CType(Objekt, clsBaustromverteiler).ObjekteSpeichern(_dictObjekte)
            End If
            _dictObjekte.Add(Objekt.ID, Objekt)
        Catch ex As Exception
            _DoppelteObjekte = True
            AppError.WriteLog(Anwendung.Translate("Objekt '{0}' existiert bereits!", CStr(Objekt.ID)), TraceEventType.Error, False)
        End Try
        Return True
    End Function

    ''' <summary>Baut eine neue Objektliste auf.</summary>
    Function ObjektListeErstllen(ByVal Netz As clsNetz, _
                                 ByVal dictObjekte As Dictionary(Of Integer, clsObjekt), _
                                 ByRef DoppelteObjekte As Boolean) As Boolean

        Try
            ' The fields are set before the walk and the target is cleared afterwards, so
            ' AddObjekt only works inside this call.
            Me._dictObjekte = dictObjekte
            Me._DoppelteObjekte = False
            ' The walk starts at ObjectRoot with level 0 and no parameter.
            Netz.StartRecursion(Netz.ObjectRoot, AddressOf AddObjekt, 0, Nothing)
            Me._dictObjekte = Nothing
            ' The flag is copied out before returning, so a later call can reset the field.
            DoppelteObjekte = Me._DoppelteObjekte
            Return True
        Catch ex As Exception
            AppError.Message(ex)
            Return False
        End Try
    End Function
#End Region

#Region "Diverse Funktion"

    Property Benutzerdaten() As Anwendung.stcBenutzerdaten
        Get
            Return Anwendung.Benutzerdaten
        End Get
        Set(ByVal value As Anwendung.stcBenutzerdaten)
            ' Setting the value saves the user data at once via WriteBenutzerdaten.
            Anwendung.Benutzerdaten = value
            Anwendung.WriteBenutzerdaten()
        End Set
    End Property

    Function ImportProtokollSpeichern(ByVal Anlage As clsAnlage) As Boolean
        Return clsProjektDB.ImportProtokollSpeichern(DB, Anlage)
    End Function

#End Region

End Class
