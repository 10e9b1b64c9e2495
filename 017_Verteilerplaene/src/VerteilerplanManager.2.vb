Imports Netzeditor
Imports System.ComponentModel
Imports Verteilerplaene.Verteilerplan
Imports System.Windows
Imports Netz_GUI
Imports System.Data.OleDb
Imports InstromKernel
Imports SyviNor

''' <summary>
''' Single instance that holds the distribution board plans of one installation at a time.
''' Preinitialize runs once with the editor; LoadFromDB or InitNeueAnlage binds an installation,
''' and Release clears it before the next one.
''' </summary>
Public Class VerteilerplanManager
    Implements INotifyPropertyChanged

    Public Const PLE_BREITE As Double = 18
    Public Const PLE_HOEHE As Double = 150
    Public Const PLE_HOEHE_ELEM As Double = 60

#Region "Nested declarations"

    ''' <summary>
    ''' Ueberprueft die Bearbeitungsrechte, eventuelle Nachfrage an den Benutzer, und startet die jeweilige Operation.
    ''' </summary>
    ''' <param name="plan">Zugriff auf den Verteilerplan</param>
    ''' <param name="projekt">Zugriff auf das Projekt, um die Bearbeitungsrechte zu überprüfen oder den Bearbeitungsstatus zu setzen</param>
    ''' <returns>Wahrheitswert, ob die Operation gestartet wurde.</returns>
    Public Delegate Function VerteilerplanOperation(ByVal plan As Verteilerplan, ByVal projekt As clsProjekt) As Boolean

    Public Delegate Sub AnlagenplanSpeichernDelegate()

#End Region

#Region "Singleton stuff"
    Private Shared _instance As VerteilerplanManager
#End Region

#Region "Enums"

#End Region

#Region "Member variables"

    'Allgemeines
    Private _isInited As Boolean = False

    'Management der gültigen Verteilerpläne
    Private _plaene As New List(Of Verteilerplan)
    Private _selectedPlan As Verteilerplan = Nothing
    Private _anlagenplan As clsNetz = Nothing

    'Schnittstelle zur Anwendung
    Private _EditorControl As EditorControl
    Private _VerteilerWindows As New List(Of Window)

    Private _VerteilerplanBefehle As Verteilerplan_Befehle


#End Region

#Region "Properties"

#Region "INotifyPropertyChanged implementation"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

    ''' <summary>
    ''' Gibt an, ob die Verteilerplaene initialisiert wurden. 
    ''' </summary>
    ''' <returns>Wahrheitswert, ob der Verteilerplanmanager initialisiert wurde.</returns>
    Public ReadOnly Property IsInited As Boolean
        Get
            Return _isInited
        End Get
    End Property


    ''' <summary>
    ''' Gibt einen spezifischen Verteilerplan zurück.
    ''' </summary>
    ''' <param name="ID">ID des gesuchten Verteilerplanes.</param>
    ''' <returns>Instanz des Verteilerplanes oder Null, wenn in der Anlage kein Verteilerplan mit der entsprechenden ID (( <paramref name="ID"/> )) existiert.</returns>
    Default Public ReadOnly Property Plan(ByVal ID As Integer) As Verteilerplan
        Get
            ' First throws when no plan has this ID, so callers check HasPlan beforehand, as
            ' verteilerplanInfoProvider does.
            Return (From o In _plaene Where o.ID = ID).First
        End Get
    End Property

    ''' <summary>
    ''' Gibt einen spezifischen Verteilerplan zurück.
    ''' </summary>
    ''' <param name="bezeichnung">Bezeichnung des gesuchten Verteilerplanes.</param>
    ''' <returns>Instanz des Verteilerplanes oder Null, wenn in der Anlage kein Verteilerplan mit der entsprechenden Bezeichnung (( <paramref name="bezeichnung"/> )) existiert.</returns>
    Default Public ReadOnly Property Plan(ByVal bezeichnung As String) As Verteilerplan
        Get
            Return (From o In _plaene Where o.Bezeichnung = bezeichnung).First
        End Get
    End Property

    ''' <summary>
    ''' Gibt eine Liste aller gültigen Verteilerpläne zurück.
    ''' </summary>
    ''' <returns>Liste aller Verteilerpläne in der Anlage.</returns>
    Public ReadOnly Property Plaene As IList(Of Verteilerplan)
        Get
            ' A read-only wrapper over the live list: it reflects later adds and removes, but
            ' callers cannot change it.
            Return _plaene.AsReadOnly
        End Get
    End Property

    Public ReadOnly Property PlaeneCount As Integer
        Get
            Return _plaene.Count
        End Get
    End Property

    ''' <summary>
    ''' Gibt einen Verweis auf den ausgewählten / aktuellen Verteilerplan zurück bzw. erlaubt es, einen Verteilerplan als zuletzt ausgewählt festzulegen.
    ''' </summary>
    ''' <value>Verteilerplan, der mit dieser Operation ausgewählt werden soll.</value>
    ''' <returns>Verteilerplan, der mit dieser Operation als letzter ausgewählt wurde.</returns>
    Public Property SelectedPlan As Verteilerplan
        Get
            Return _selectedPlan
        End Get
        Set(ByVal value As Verteilerplan)
            If value IsNot Nothing Then
                ' Resolves the value by ID to the instance held in _plaene, so SelectedPlan is
                ' always a list member. Verteilerplan_Changed relies on this for its reference
                ' comparison. The value's ID must be in the list, because First throws when
                ' nothing matches.
                _selectedPlan = (From o In _plaene Where o.ID = value.ID).First
            Else
                _selectedPlan = Nothing
            End If
            Me.NotifyPropertyChanged("SelectedPlan")
            Me.NotifyPropertyChanged("IsPlanSelected")
        End Set
    End Property

    ''' <summary>
    ''' Gibt einen Wahrheitswert zurück, der angibt, ob mit der letzten Operation ein Verteilerplan ausgewählt wurde.
    ''' </summary>
    ''' <returns>Wahrheitswert, der angibt, ob Not SelectedPlan Is Nothing.</returns>
    Public ReadOnly Property IsPlanSelected As Boolean
        Get
            Return _selectedPlan IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Zugriff auf den Anlagenplan
    ''' </summary>
    ''' <returns>Zugehöriger Anlagenplan des Verteilermanagers; Nothing, wenn der Verteilerplan nicht initialisiert ist.</returns>
    Public ReadOnly Property Anlagenplan As clsNetz
        Get
            Return _anlagenplan
        End Get
    End Property

    Public ReadOnly Property Befehle As Verteilerplan_Befehle
        Get
            Return _VerteilerplanBefehle
        End Get
    End Property

    Public ReadOnly Property IsFensterOffen As Boolean
        Get
            Return _VerteilerWindows.Count > 0
        End Get
    End Property

    Public Property DruckeAufbauplanKomponenten As VerteilerplanOperation

    Public Property DruckeAufbauplan As VerteilerplanOperation

    Public Property DruckeStromlaufplan As VerteilerplanOperation


#End Region

#Region "Constructor, Dispose, Instance"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Erstellt eine Instanz des VerteilerplanManagers, wenn noch keine existiert, ansonsten wird die existierende Instanz zurückgegeben.
    ''' </summary>
    ''' <returns>Verweis auf die (einzige) Instanz des Verteilerplanmanagers.</returns>
    Public Shared ReadOnly Property Instance As VerteilerplanManager
        Get
            ' Created on first access; the private constructor leaves this as the only way to
            ' get an instance.
            If _instance Is Nothing Then
                _instance = New VerteilerplanManager
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Gibt einen Verweis auf die (einzige) Instanz der Klasse Verteilerplan zurück. [Für Abwärtskompatibilität]
    ''' </summary>
    ''' <returns>Instanz des Verteilerplanmanagers.</returns>
    Public Shared Function GetInstance() As VerteilerplanManager
        Return Instance
    End Function


    ''' <summary>
    ''' Führt alle Aktionen aus, die zwischen den Projekten konstant sind. Die UI-Klasse wird referenziert und das User Interface erstellt.
    ''' </summary>
    ''' <param name="ec">UI-Klasse, in der das Bearbeitungs-UI geladen wird.</param>
    Public Sub Preinitialize(ByVal ec As EditorControl)
        _EditorControl = ec
        ' Befehle is Nothing until Preinitialize has run.
        _VerteilerplanBefehle = New Verteilerplan_Befehle(_EditorControl)
    End Sub

    ''' <summary>
    ''' Temporäre Methode, um das Management einer Neuen Anlage zu übergeben und einen richtigen Anlagenplan zu erzeugen.
    ''' </summary>
    ''' <param name="anlagenplan">Anlagenplan</param>
    Public Sub InitNeueAnlage(ByVal anlagenplan As clsNetz)
        initialize(anlagenplan)
    End Sub

    Private Sub initialize(ByVal anlagenplan As clsNetz)
        _anlagenplan = anlagenplan


        'Den ersten / einzigen Plan als ausgewählt markieren
        If _plaene.Count > 0 Then
            SelectedPlan = _plaene.First
        End If

        ' Lets clsNetz ask for a plan's name and selection state by ID, through
        ' verteilerplanInfoProvider.
        _anlagenplan.VerteilerplanInfoProvider = New clsNetz.VerteilerplanInfoDelegate(AddressOf verteilerplanInfoProvider)

        _isInited = True
        NotifyPropertyChanged("IsInited")
    End Sub

    ''' <summary>
    ''' Gibt die einzige Instanz des Verteilerplanmanagers frei.
    ''' </summary>
    Public Sub Release()
        _plaene.Clear()
        _anlagenplan = Nothing
        ' Runs after Clear without harm, because the setter skips the list lookup for Nothing.
        SelectedPlan = Nothing
        _isInited = False
        NotifyPropertyChanged("IsInited")
    End Sub


#End Region

#Region "Public Methods"

#Region "Pläne verwalten"

    ''' <summary>
    ''' Gibt Wahr zurück, wenn der Plan mit der angegebenen ID genau einmal in der Liste enthalten ist.
    ''' </summary>
    ''' <param name="id">ID des Planes.</param>
    ''' <returns>Wahrheitswert, ob der Plan vorhanden und einzigartig ist.</returns>
    Public Function HasPlan(ByVal id As Integer)
        ' Count = 1 means a duplicated ID counts as absent. This is why LoadFromDB checks it
        ' before adding each plan.
        Return (From o In _plaene Where o.ID = id).Count = 1
    End Function

    ''' <summary>
    ''' Fügt einen Plan ein.
    ''' </summary>
    ''' <param name="p">Einzufügender Plan.</param>
    ''' <param name="anlageChanged">Gibt an, ob die Anlage als "Modifiziert" markiert werden kann.</param>
    Private Sub AddPlan(ByVal p As Verteilerplan, Optional ByVal anlageChanged As Boolean = True)
        If HasPlan(p.ID) Then Exit Sub
        AddHandler p.PropertyChanged, AddressOf Verteilerplan_Changed
        _plaene.Add(p)
        ' LoadFromDB passes False so that loading plans does not mark the project as modified.
        Me.NotifyPropertyChanged("Plan", anlageChanged)
        Me.NotifyPropertyChanged("Plaene", anlageChanged)
    End Sub

    ''' <summary>
    ''' Fügt einen neuen Verteilerplan im aktuellen Anlagenplan hinzu. 
    ''' </summary>
    Public Function AddPlanNew(ByVal caller As Window) As Verteilerplan
        ' The ID is only taken if the dialog confirms. A cancelled plan is never added, so the
        ' same ID is handed out again next time.
        Dim newVerteilerplan As New Verteilerplan(GetNextPlanID(), _anlagenplan)

        Dim epDlg As New VerteilerplanEditDlg(newVerteilerplan, True)
        epDlg.Owner = caller

        Dim result As Boolean? = epDlg.ShowDialog()

        ' ShowDialog returns a nullable Boolean; only an explicit True adds the plan.
        If result.HasValue AndAlso result.Value = True Then
            AddPlan(newVerteilerplan)
            Return newVerteilerplan
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Entfernt den angegebenen und alle dazugehörigen Verteilerplanobjekte aus dem Verteilerplan.
    ''' </summary>
    ''' <param name="p">Zu entfernender Verteilerplan.</param>
    ''' <exception cref="System.ArgumentNullException">Wenn ((<paramref name="p"/>)) Nothing ist.</exception>
    Public Sub RemovePlan(ByVal p As Verteilerplan)
        If p Is Nothing Then Throw New ArgumentNullException("Plan")
        ' The plan's objects are removed before the plan leaves the list.
        p.RemoveAll(True)
        _plaene.Remove(p)
        ' If the removed plan was selected, selection moves to the first remaining plan, or to
        ' Nothing when the list is empty.
        If Not SelectedPlan Is Nothing AndAlso SelectedPlan.ID = p.ID Then
            If _plaene.Count > 0 Then SelectedPlan = _plaene(0) Else SelectedPlan = Nothing
            Me.NotifyPropertyChanged("SelectedPlan")
        End If
        Me.NotifyPropertyChanged("Plan", True)
        Me.NotifyPropertyChanged("Plaene", True)
    End Sub

    ''' <summary>
    ''' Öffnet das Dialogfenster zur Verwaltung der Verteilerpläne.
    ''' </summary>
    Public Sub Verwalten(ByVal caller As Window)
        Dim verwaltungFenster As New VerteilerVerwaltungFenster()
        verwaltungFenster.Owner = caller

        verwaltungFenster.ShowDialog()
    End Sub

    ''' <summary>
    ''' Gibt die ID zurück, die gültig ist, wenn sie an einen neuen VerteilerplanManager weitergegeben wird.
    ''' </summary>
    ''' <returns>Nächste gültige einzigartige ID des Verteilerplans.</returns>
    Private Function GetNextPlanID() As Integer
        Dim g As IEnumerable(Of Integer) = From o In _plaene Select o.ID
        ' Max throws on an empty sequence, hence the Count check. For IDs 0, 3 and 5 the next
        ' ID is 6; gaps are never reused, and an empty list starts at 0.
        Return If(g.Count > 0, g.Max + 1, 0)
    End Function

#End Region

#End Region

#Region "Private Methods"
    Private Sub NotifyPropertyChanged(ByVal prop As String, Optional ByVal anlageChanged As Boolean = False)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
        If anlageChanged Then setAnlageChanged()
    End Sub

    Private Function verteilerplanInfoProvider(ByVal verteilerplanID As Integer) As clsNetz.VerteilerplanInfo
        ' Returns Nothing before initialization and for unknown IDs, including the unassigned
        ' value -1.
        If Not Me.IsInited Then Return Nothing
        If Not HasPlan(verteilerplanID) Then Return Nothing

        Dim info As New clsNetz.VerteilerplanInfo

        info.Name = Me.Plan(verteilerplanID).Bezeichnung
        info.IsSelected = (Me.SelectedPlan IsNot Nothing AndAlso verteilerplanID = Me.SelectedPlan.ID)

        Return info
    End Function

    Private Sub setAnlageChanged()
        ' Does nothing until the manager is inited with an installation. The DirectCast throws
        ' if NetzBefehle is not a clsNetzBearbeiten.
        If IsInited AndAlso Anlagenplan IsNot Nothing Then
            DirectCast(Anlagenplan.NetzBefehle, clsNetzBearbeiten).Changed = True
        End If
    End Sub

#End Region

#Region "Public Database Interaction"

    ''' <summary>
    ''' Pläne prüfen, inkonsistente Plan-Objekte entsprechend ausbessern.
    ''' </summary>
    ''' <remarks>Fehlerhafte Zuordnungen (z.B. wegen zweigweiser Zuordnung) werden behoben.</remarks>
    Public Sub PruefeKonsistenz(Optional ByVal verbose As Boolean = True, Optional ByVal notifyChanges As Boolean = True)
        Dim all = Anlagenplan.GatherRecursion(Anlagenplan.ObjectRoot, AddressOf BMK.AcceptAll, 0, Nothing)


        ' Collects every plan touched by the repairs, each only once. Each one gets a single
        ' NotifyElementsChanged at the end instead of one per change.
        Dim prozessFinished As New List(Of Verteilerplan)

        For Each p In _plaene
            'Alle Verteilerplanobjekte im Plan p prüfen, ob dieses noch in der Anlage vorhanden ist,
            'bzw. das Objekt noch im Plan enthalten ist
            For Each x In (From ob In p.Elemente Where ob.VerteilerplanID <> p.ID OrElse Not all.Contains(ob)).ToList
                If p.Remove(x, False) Then
                    If Not prozessFinished.Contains(p) Then prozessFinished.Add(p)
                End If
            Next
        Next


        Dim error_found As Boolean = False
        For Each o As clsObjekt In all
            'Prüfen, ob das Objekt noch einem definierten Verteilerplan zugeordnet ist
            If o.VerteilerplanID <> -1 Then
                ' Unsuitable consumers are unassigned silently; only unknown plan IDs set
                ' error_found and trigger the warning.
                If TypeOf o Is clsVerbraucher AndAlso Not DirectCast(o, clsVerbraucher).IsVerteilerplanGeeignet Then
                    If HasPlan(o.VerteilerplanID) Then
                        Dim pv As Verteilerplan = Plan(o.VerteilerplanID)
                        If pv.Remove(o, False) AndAlso Not prozessFinished.Contains(pv) Then prozessFinished.Add(pv)
                    End If
                    o.VerteilerplanID = -1
                ElseIf Not HasPlan(o.VerteilerplanID) Then
                    o.VerteilerplanID = -1
                    error_found = True
                Else
                    'Objekt im Plan anfügen
                    Dim p As Verteilerplan = Plan(o.VerteilerplanID)
                    If Not p.Contains(o) Then
                        If p.AddFromAnlagenplan(o, False) AndAlso Not prozessFinished.Contains(p) Then prozessFinished.Add(p)
                    End If
                End If
            End If
        Next
        If error_found Then
            If verbose Then Anwendung.Warnung("Fehlerhafte Verteilerplanzuordnungen gefunden.", _
                                              "Die fehlerhaften Zuordnungen wurden automatisch entfernt.", _
                                              MessageBoxButton.OK, Nothing)
        End If

        Dim invalid_ids As New List(Of Integer)

        'Zweigweise die Verteilerplanzuordnung vergleichen
        For Each o In all
            If TypeOf (o) Is clsZweig Then
                ' Each branch object from index 1 on must carry the branch's own plan ID; each
                ' mismatch adds that object's ID to invalid_ids.
                For i = 1 To DirectCast(o, clsZweig).AnzahlObjekte - 1
                    Dim z As clsObjekt = DirectCast(o, clsZweig).ZweigObjekt(i)

                    If o.VerteilerplanID <> z.VerteilerplanID Then
                        invalid_ids.Add(z.ID)
                    End If
                Next
            End If
        Next

        Dim has_inconsistent_problem As Boolean = invalid_ids.Count > 0
        Dim repair As Boolean = True
        If has_inconsistent_problem Then
            If verbose Then
                'In der Liste enthaltene Objekte müssen entfernt und dem korrekten Verteilerplan zugeordnet werden.
                Dim idstr As String = ""
                For Each id As Integer In invalid_ids
                    idstr &= id.ToString & ", "
                Next
                ' Strips the trailing separator, e.g. "3, 7, " becomes "3, 7".
                If idstr.Length > 2 Then idstr = idstr.Substring(0, idstr.Length - 2)

                ' The user is only asked when DebugAnzeige > 0; otherwise, and whenever
                ' verbose is False, repair stays True and the repair runs without asking.
                If Anwendung.Programm.DebugAnzeige > 0 Then
                    'Fragen, ob weitergemacht werden soll
                    repair = (Anwendung.Rueckfrage("Die Verteilerplandaten sind inkonsistent.", _
                                                   "Es wurden Zweigobjekte gefunden, die nicht dem Verteilerplan des Zweiges zugeordnet sind. Die IDs der Zweigobjekte lauten:" & vbCrLf & vbCrLf & _
                                                   idstr & vbCrLf & vbCrLf & _
                                                   "Soll versucht werden, das Problem automatisch zu beheben?", _
                                                   MessageBoxButton.YesNo, Nothing) = MessageBoxResult.Yes)
                Else
                    repair = True
                End If
            End If
        End If


        'Probleme beheben
        If has_inconsistent_problem Then
            If repair Then
                For Each id As Integer In invalid_ids
                    'Objekt in der Anlage lokalisieren
                    Dim obj As clsObjekt = (From x In all Where x.ID = id).First

                    'Objekt entfernen, sofern es als Verteilerplanqualifiziert markiert ist
                    If obj.VerteilerplanID <> -1 Then
                        Dim p As Verteilerplan = Instance.Plan(obj.VerteilerplanID)
                        If p.Remove(obj, False) Then
                            If Not prozessFinished.Contains(p) Then prozessFinished.Add(p)
                        End If
                    End If

                    'Objekt korrekt zum Verteilerplan des Zweiges zuordnen
                    Dim zweigplanId As Integer = obj.Zweig.VerteilerplanID
                    If obj.Zweig.VerteilerplanID <> -1 Then
                        Dim p As Verteilerplan = Instance.Plan(zweigplanId)
                        If p.AddFromAnlagenplan(obj, False) Then
                            If Not prozessFinished.Contains(p) Then prozessFinished.Add(p)
                        End If
                    End If
                Next
            End If
        End If

        'Spezialfall: Zweig mit genau einem Objekt
        'In diesem Fall werden Zweig und Einzelobjekt als verteilerplanzugeordnet gewertet und 
        'zusammengefasst.
        For Each o In all
            ' A line that is the only object of its branch is merged with the branch, and the
            ' line's assignment wins. If the line is unassigned, the branch leaves its plan;
            ' otherwise the branch joins the line's plan.
            If o.ClassID = clsDef.enmClassID.Leitung AndAlso o.Zweig IsNot Nothing AndAlso o.Zweig.AnzahlObjekte = 1 Then
                Dim leit As clsLeitung = DirectCast(o, clsLeitung)

                If leit.Zweig.VerteilerplanID <> leit.VerteilerplanID Then
                    If leit.VerteilerplanID = -1 Then
                        ' The two IDs differ and the line's is -1, so the branch's ID here is
                        ' an assigned one.
                        Dim p As Verteilerplan = Instance.Plan(leit.Zweig.VerteilerplanID)
                        If p.Remove(leit.Zweig, False) Then
                            If Not prozessFinished.Contains(p) Then prozessFinished.Add(p)
                        End If
                    Else
                        Dim p As Verteilerplan = Instance.Plan(leit.VerteilerplanID)
                        If p.AddFromAnlagenplan(leit.Zweig, False) Then
                            If Not prozessFinished.Contains(p) Then prozessFinished.Add(p)
                        End If
                    End If
                End If
            End If
        Next

        'Zusammenhang aller Pläne prüfen.
        For Each p In _plaene
            ' Connectivity is refreshed for every plan, whether or not it was changed above.
            p.SLP.RefreshIsZusammenhaengend()
        Next

        If notifyChanges Then
            For Each p In prozessFinished
                p.NotifyElementsChanged()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Pläne aus einer bestehenden Datenbank laden.
    ''' </summary>
    ''' <param name="DBSource">Datenbank, aus der die Verteilerplandaten geladen werden.</param>
    ''' <param name="anlagenplan">Anlagenplan, der mit einem Verteilerplan verknüpft werden soll.</param>
    ''' <returns>Wahrheitswert, ob das Laden erfolgreich war.</returns>
    Public Function LoadFromDB(ByVal DBSource As clsDatabase, ByVal anlagenplan As clsNetz) As Boolean

        'Sicherstellen, dass der PlaeneManager neu erzeugt wird.
        If IsInited Then Throw New Exception("Bereits initialisiert")

        'Initialize the Manager and all plans.
        Dim Query As String = "SELECT DISTINCT PlanID FROM Verteilerplan WHERE SpgFallID = " & CStr(anlagenplan.AnlagenID)
        Dim planReader As OleDbDataReader = DBSource.GetDataReader(Query)

        Try
            While planReader.Read()
                Dim id As Integer = clsDatabase.IntegerAuslesen(planReader, "PlanID").Value
                ' Duplicate IDs abort the load, because HasPlan and Plan() need each ID to be
                ' unique.
                If HasPlan(id) Then Throw New Exception("Verteilerplan-IDs nicht eindeutig")

                Dim neuerPlan As New Verteilerplan(id, anlagenplan)

                ' Returning here still closes the reader in Finally. Plans read so far stay in
                ' the list, and IsInited stays False.
                If Not neuerPlan.LoadFromDB(DBSource) Then Return False
                Me.AddPlan(neuerPlan, False)
            End While

            ' initialize must run before PruefeKonsistenz, because the check reads
            ' Anlagenplan, which is only set inside initialize. It also selects the first
            ' loaded plan and marks the manager as inited.
            initialize(anlagenplan)
            ' Runs verbose so the user sees repaired assignments, but passes notifyChanges
            ' False so the freshly loaded plans raise no NotifyElementsChanged.
            PruefeKonsistenz(True, False)

            Return True
        Catch ex As Exception
            AppError.Message(ex, Query, False)
            Return False
        Finally
            planReader.Close()
        End Try


    End Function

    ''' <summary>
    ''' Die Verteilerplaene in die Anlagendatenbank schreiben.
    ''' </summary>
    ''' <returns>Wahrheitswert, ob das Speichern erfolgreich war.</returns>
    Public Function SaveToDB(ByVal DB As clsDatabase) As Boolean

        'Alle vorhandenen Verteilerplandaten aus der Datenbank entfernen
        Dim query As String
        Try
            ' Saving rewrites everything: all object rows and plan rows of this installation
            ' are deleted, then savePlanToDB inserts the current state.
            query = "Delete From VAPObjekt Where SpgFallID = " & Anlagenplan.AnlagenID
            DB.ExecuteNonQuery(query, True)

            query = "Delete From Verteilerplan Where SpgFallID = " & Anlagenplan.AnlagenID
            DB.ExecuteNonQuery(query, True)

            Return savePlanToDB(DB)
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Private Function savePlanToDB(ByVal DB As clsDatabase) As Boolean
        Try
            'Datenbank-Interaktion vorbereiten
            Dim cmd As New OleDbCommand
            ' The parameters are declared once, and one prepared insert command is reused for
            ' every plan. Names, types and lengths must match the Verteilerplan table columns;
            ' BMK takes up to 100 characters, texts 255, paper fields 2.
            Dim prm As New clsDatabase.clsParameterListe

            prm.Add("PlanID", OleDbType.Integer)
            prm.Add("SpgFallID", OleDbType.Integer)
            prm.Add("BMK", OleDbType.Char, 100)
            prm.Add("Hersteller", OleDbType.Char, 255)
            prm.Add("Typbezeichnung", OleDbType.Char, 255)
            prm.Add("Bezeichnung", OleDbType.Char, 255)

            prm.Add("SLP_Positioniert", OleDbType.Integer)
            prm.Add("SLP_Papiergroesse", OleDbType.Char, 2)
            prm.Add("SLP_Papierformat", OleDbType.Char, 2)
            prm.Add("SLP_DruckZoom", OleDbType.Double)

            prm.Add("VAP_Hoehe", OleDbType.Double)
            prm.Add("VAP_Breite", OleDbType.Double)
            prm.Add("VAP_RasterX", OleDbType.Single)
            prm.Add("VAP_RasterY", OleDbType.Single)
            prm.Add("VAP_Papiergroesse", OleDbType.Char, 2)
            prm.Add("VAP_Papierformat", OleDbType.Char, 2)
            prm.Add("VAP_DruckZoom", OleDbType.Double)

            'Befehl generieren und Verteilerplangrunddaten speichern
            If DB.InsertCommand("Verteilerplan", prm, cmd) Then
                'Alle Verteilerpläne durchlaufen
                For Each p In _plaene
                    prm.Value("PlanID") = p.ID
                    prm.Value("SpgFallID") = p.Anlagenplan.AnlagenID
                    prm.Value("BMK") = p.BMK
                    prm.Value("Hersteller") = p.Hersteller
                    prm.Value("Typbezeichnung") = p.Typbezeichnung
                    prm.Value("Bezeichnung") = p.Bezeichnung

                    ' The Boolean is stored as the integer 1 or 0.
                    prm.Value("SLP_Positioniert") = IIf(p.SLP.IsPositioniert, 1, 0)
                    prm.Value("SLP_Papiergroesse") = p.SLPPrintParams.Papiergroesse
                    prm.Value("SLP_Papierformat") = p.SLPPrintParams.Ausrichtung
                    prm.Value("SLP_DruckZoom") = p.SLPPrintParams.Zoom

                    prm.Value("VAP_Hoehe") = p.VAP.Hoehe
                    prm.Value("VAP_Breite") = p.VAP.Breite
                    prm.Value("VAP_RasterX") = p.VAP.RasterOffset.X
                    prm.Value("VAP_RasterY") = p.VAP.RasterOffset.Y
                    prm.Value("VAP_Papiergroesse") = p.VAPPrintParams.Papiergroesse
                    prm.Value("VAP_Papierformat") = p.VAPPrintParams.Ausrichtung
                    prm.Value("VAP_DruckZoom") = p.VAPPrintParams.Zoom

                    ' An affected-row count of 0 or less counts as failure. The first failure
                    ' throws and skips the remaining plans; the plans written before it stay
                    ' in the database.
                    If DB.ExecutePrepare(cmd, prm) <= 0 Then Throw New Exception("Fehler beim Speichern eines Verteilerplanes")

                    If Not p.VAP.SaveObjectsToDB(DB) Then Throw New Exception("Fehler beim Speichern der Aufbauplanobjekte")

                Next
                Return True 'Exceptions eingeschlossen
            Else
                Return _plaene.Count = 0 'Nur erfolgreich, wenn keine Pläne vorhanden
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

#End Region

#Region "Fenster- / Ausgabeoperations laden und schließen"

    ''' <summary>
    ''' Aufbauplan eines Verteilerplanes in einem eigenen Fenster anzeigen.
    ''' </summary>
    Public Sub ShowAufbauplan(ByVal plan As Verteilerplan, _
                                        ByVal projekt As clsProjekt, _
                                        ByVal speichern As AnlagenplanSpeichernDelegate)

        'Prüfen, ob der Nutzer den Plan ansehen darf
        If Not plan.IsAllowedViewVAP(True) Then Exit Sub

        'Fenster erzeugen
        Dim fenster As New VerteilerAufbauplanFenster(plan.VAP, projekt)
        fenster.AnlagenplanSpeichern = speichern

        ' The window is tracked until it closes; VerteilerWindow_Closed removes it and updates
        ' IsFensterOffen.
        AddHandler fenster.Closed, AddressOf VerteilerWindow_Closed
        _VerteilerWindows.Add(fenster)

        fenster.Show()

        NotifyPropertyChanged("IsFensterOffen")
    End Sub

    ''' <summary>
    ''' Stromlaufplan eines Verteilerplanes in einem eigenen Fenster anzeigen.
    ''' </summary>
    Public Sub ShowStromlaufplan(ByVal plan As Verteilerplan, _
                               ByVal projekt As clsProjekt, _
                               ByVal speichern As AnlagenplanSpeichernDelegate)

        If Not plan.IsAllowedViewSLP(True) Then Exit Sub

        Dim fenster As New StromlaufplanFenster(plan.SLP, projekt)
        fenster.AnlagenplanSpeichern = speichern

        AddHandler fenster.Closed, AddressOf VerteilerWindow_Closed
        _VerteilerWindows.Add(fenster)

        fenster.Show()

        NotifyPropertyChanged("IsFensterOffen")
    End Sub

    ''' <summary>
    ''' Alle offenen Verteilerplaneditorfenster schließen
    ''' </summary>
    Public Sub CloseAllWindows()
        ' Close raises Closed, and VerteilerWindow_Closed then removes the window from
        ' _VerteilerWindows during this loop. Walking backwards keeps the remaining indices
        ' valid.
        For i = _VerteilerWindows.Count - 1 To 0 Step -1
            _VerteilerWindows(i).Close()
        Next
    End Sub
#End Region

#Region "Event Handlers"
    Public Sub VerteilerWindow_Closed(ByVal sender As Object, ByVal args As EventArgs)
        Dim fenster As Window = DirectCast(sender, Window)
        RemoveHandler fenster.Closed, AddressOf VerteilerWindow_Closed

        ' Notifies only if the window was still tracked.
        If _VerteilerWindows.Remove(fenster) Then NotifyPropertyChanged("IsFensterOffen")
    End Sub

    Private Sub Verteilerplan_Changed(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' This is a reference comparison. It works because the SelectedPlan setter always
        ' stores the instance from _plaene.
        If DirectCast(sender, Verteilerplan) Is SelectedPlan Then
            NotifyPropertyChanged("SelectedPlan")
        End If

        ' Any change to any plan marks the installation as modified.
        setAnlageChanged()
    End Sub
#End Region

End Class
