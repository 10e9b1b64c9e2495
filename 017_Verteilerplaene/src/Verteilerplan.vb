Imports Netzeditor
Imports SyviNor
Imports System.Data.OleDb
Imports System.ComponentModel

Public Class Verteilerplan
	Implements INotifyPropertyChanged

	''' <summary>
	''' Length threshold for Leitung objects in the surroundings search. Only lengths strictly above
	''' it end the search, so a length of exactly 0.5 is still followed.
	''' </summary>
	Public Const REK_LEITUNG_LIMIT As Double = 0.5

	Private _elements As New List(Of clsObjekt)
	Private _anlagenplan As clsNetz = Nothing
	Private _ID As Integer
	Private _bezeichnung As String
	Private _bmk As String
	Private _hersteller As String
	Private _typ As String
	Private _VAP As VerteilerAufbauplan
	Private _SLP As Stromlaufplan

	''' <summary>
	''' Event für Änderungen an Eigenschaften
	''' </summary>
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

	Public ReadOnly Property ID As Integer
		Get
			Return _ID
		End Get
	End Property

	Public Property Bezeichnung As String
		Get
			Return _bezeichnung
		End Get
		Set(value As String)
			' Unchanged values raise no event. VB string comparison treats Nothing and "" as
			' equal, so switching between them is silent too.
			If value = _bezeichnung Then Return

			_bezeichnung = value
			NotifyPropertyChanged("Bezeichnung")
		End Set
	End Property

	Public Property BMK As String
		Get
			Return _bmk
		End Get
		Set(value As String)
			If value = _bmk Then Return

			_bmk = value
			NotifyPropertyChanged("BMK")
		End Set
	End Property

	Public Property Hersteller As String
		Get
			Return _hersteller
		End Get
		Set(value As String)
			If value = _hersteller Then Return

			_hersteller = value
			NotifyPropertyChanged("Hersteller")
		End Set
	End Property

	Public Property Typbezeichnung As String
		Get
			Return _typ
		End Get
		Set(value As String)
			If value = _typ Then Return

			_typ = value
			NotifyPropertyChanged("Typbezeichnung")
		End Set
	End Property

	Public ReadOnly Property Elemente As IList(Of clsObjekt)
		Get
			' Callers get a read-only view. Changes must go through Add and Remove so that
			' VerteilerplanID stays in sync.
			Return _elements.AsReadOnly()
		End Get
	End Property

	Public ReadOnly Property VAP As VerteilerAufbauplan
		Get
			Return _VAP
		End Get
	End Property

	Public ReadOnly Property SLP As Stromlaufplan
		Get
			Return _SLP
		End Get
	End Property

	Public ReadOnly Property Anlagenplan As clsNetz
		Get
			Return _anlagenplan
		End Get
	End Property

	Public ReadOnly Property SLPPrintParams As Verteilerplan.PrintParams
		Get
			Return _SLPPrintParams
		End Get
	End Property

	Public ReadOnly Property VAPPrintParams As Verteilerplan.PrintParams
		Get
			Return _VAPPrintParams
		End Get
	End Property

	Sub New(ByVal __id As Integer, aplan As clsNetz)
		_ID = __id

		_anlagenplan = aplan

		' The layout and circuit plans receive this instance as owner and exist from construction
		' on.
		_VAP = New VerteilerAufbauplan(Me)
		AddHandler _VAP.PropertyChanged, AddressOf VAP_Changed
		AddHandler _VAP.ElementChanged, AddressOf VAPElement_Changed

		_SLP = New Stromlaufplan(Me)
	End Sub

	Public Function LoadFromDB(DB As clsDatabase)
		Dim SQL As String = "SELECT * FROM Verteilerplan WHERE SpgFallID = " & Anlagenplan.AnlagenID & " AND PlanID = " & Me.ID
		Dim t As OleDbDataReader = DB.GetDataReader(SQL)

		Try
			' When there is no row for this plan and network, nothing is loaded and False is
			' returned. The Finally block still closes the reader.
			If t.Read() = False Then Return False

			Me.BMK = clsDatabase.StringAuslesen(t, "BMK", "")
			Bezeichnung = clsDatabase.StringAuslesen(t, "Bezeichnung", "")
			Hersteller = clsDatabase.StringAuslesen(t, "Hersteller", "")

			Typbezeichnung = clsDatabase.StringAuslesen(t, "Typbezeichnung", "")

			' Only the stored value 1 counts as positioned. SaveToDB writes 1 or 0.
			_SLP.IsPositioniert = clsDatabase.IntegerAuslesen(t, "SLP_Positioniert") = 1

			_SLPPrintParams.Papiergroesse = clsDatabase.StringAuslesen(t, "SLP_Papiergroesse", "")
			_SLPPrintParams.Ausrichtung = clsDatabase.StringAuslesen(t, "SLP_Papierformat", "")
			_SLPPrintParams.Zoom = clsDatabase.DoubleAuslesen(t, "SLP_DruckZoom", 1)

			' The last arguments are the defaults handed to the reader: an 800 × 800 board, a grid
			' offset of 10/10 and a print zoom of 1.
			VAP.Hoehe = clsDatabase.DoubleAuslesen(t, "VAP_Hoehe", 800)
			VAP.Breite = clsDatabase.DoubleAuslesen(t, "VAP_Breite", 800)
			VAP.RasterOffset = New System.Windows.Point(clsDatabase.SingleAuslesen(t, "VAP_RasterX", 10), clsDatabase.SingleAuslesen(t, "VAP_RasterY", 10))

			_VAPPrintParams.Papiergroesse = clsDatabase.StringAuslesen(t, "VAP_Papiergroesse", "")
			_VAPPrintParams.Ausrichtung = clsDatabase.StringAuslesen(t, "VAP_Papierformat", "")
			_VAPPrintParams.Zoom = clsDatabase.DoubleAuslesen(t, "VAP_DruckZoom", 1)

			' Layout objects are read only after the plan row. If they fail to load, the whole
			' load returns False.
			If Not VAP.LoadObjectsFromDB(DB) Then Return False
			Return True
		Catch ex As Exception
			AppError.Message(ex, SQL, False)
			Return False
		Finally
			t.Close()
		End Try
	End Function

	Public Function SaveToDB(DB As clsDatabase) As Boolean
		Try
			'Verteilerplan anlegen
			Dim pl As New clsDatabase.clsParameterListe
			pl.Add("PlanID", ID)
			pl.Add("SpgFallID", Anlagenplan.AnlagenID)
			pl.AddString("BMK", Me.BMK)
			pl.AddString("Hersteller", Hersteller)
			pl.AddString("Typbezeichnung", Typbezeichnung)
			pl.AddString("Bezeichnung", Bezeichnung)
			pl.Add("SLP_Positioniert", IIf(_SLP.IsPositioniert, 1, 0))
			pl.AddString("SLP_Papiergroesse", _SLPPrintParams.Papiergroesse)
			pl.AddString("SLP_Papierformat", _SLPPrintParams.Ausrichtung)
			pl.Add("SLP_DruckZoom", _SLPPrintParams.Zoom)
			pl.Add("VAP_Hoehe", VAP.Hoehe)
			pl.Add("VAP_Breite", VAP.Breite)
			pl.Add("VAP_RasterX", VAP.RasterOffset.X)
			pl.Add("VAP_RasterY", VAP.RasterOffset.Y)
			pl.AddString("VAP_Papiergroesse", _VAPPrintParams.Papiergroesse)
			pl.AddString("VAP_Papierformat", _VAPPrintParams.Ausrichtung)
			pl.Add("VAP_DruckZoom", _VAPPrintParams.Zoom)

			' The plan row is written before the layout objects. A zero or negative result from
			' Insert aborts before any objects are saved.
			If DB.Insert("Verteilerplan", pl) <= 0 Then
				Throw New Exception("Fehler beim Speichern eines Verteilerplanes")
			End If

			If Not VAP.SaveObjectsToDB(DB) Then
				Throw New Exception("Fehler beim Speichern der Aufbauplanobjekte")
			End If

			Return True
		Catch ex As Exception
			AppError.Message(ex, False)
			Return False
		End Try
	End Function

	''' <summary>
	''' Fügt dem Verteilerplan ein Anlagenplanobjekt hinzu, sofern es noch nicht enthalten ist. (intern)
	''' </summary>
	Private Sub Add(o As clsObjekt, Optional notify As Boolean = True)
		If Not _elements.Contains(o) Then
			' Sets the back reference that CanInsert later checks against.
			o.VerteilerplanID = ID
			_elements.Add(o)

			If notify Then NotifyElementsChanged()
		End If
	End Sub

	Public Function Contains(o As clsObjekt) As Boolean
		Return _elements.Contains(o)
	End Function

	''' <summary>
	''' Entfernt ein Objekt aus dem Verteilerplan (inkl. dem Aufbauplan)
	''' </summary>
	Public Function Remove(o As clsObjekt, Optional notify As Boolean = True) As Boolean
		If _elements.Remove(o) Then
			' Resetting to -1 makes the object available to other plans again.
			o.VerteilerplanID = -1

			' Runs after the element has left the list, so the layout sees the list without it.
			_VAP.ClearInvalidObjects()

			If notify Then NotifyElementsChanged()

			Return True
		Else
			Return False
		End If
	End Function

	Public Sub Remove(lst As IList(Of clsObjekt), Optional notify As Boolean = True)
		For Each el In lst
			Remove(el, False)
		Next

		If notify Then NotifyElementsChanged()
	End Sub

	Public Sub RemoveAll(Optional notify As Boolean = True)
		While _elements.Count > 0
			' Always removes the first element, because Remove shrinks the list and a For Each
			' over it would throw.
			Remove(_elements(0), False)
		End While

		If notify Then NotifyElementsChanged()
	End Sub

	Private Sub NotifyPropertyChanged(prop As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
	End Sub

	Public Sub NotifyElementsChanged()
		NotifyPropertyChanged("Elemente")
	End Sub

	'
	' FUNKTIONEN ZUM HINZUFÜGEN VON OBJEKTEN AUS DEM ANLAGENPLAN
	'
	''' <summary>
	''' Prüft, ob das Objekt <paramref name="o"/> zum Verteilerplan hinzugefügt werden kann
	''' </summary>
	Public Function CanInsert(o As clsObjekt) As Boolean
		' An object belongs to at most one plan: it is accepted only while unassigned (-1) or
		' already assigned to this plan. The network object itself is never accepted.
		Return True _
		   AndAlso o IsNot Nothing _
		   AndAlso (o.VerteilerplanID = -1 OrElse o.VerteilerplanID = ID) _
		   AndAlso Not o.ClassID = clsDef.enmClassID.vbNetz
	End Function

	''' <summary>
	''' Fügt <paramref name="o"/> dem Verteilerplan hinzu, wenn Anlagenplan und Verteilerplan dasselbe ist
	''' </summary>
	''' <returns>Gibt <c>True</c> zurück, wenn das Objekt <paramref name="o"/> hinzugefügt wurde, ansonsten <c>False</c>. Bereits enthaltene Objekte werden auch mit <c>False</c> markiert</returns>
	Public Function AddFromAnlagenplan(o As clsObjekt, Optional notify As Boolean = True) As Boolean
		If Not CanInsert(o) Then Return False

		'o muss soweit geeignet sein
		'der Anlagenplan ist automatisch das aktuelle Netz
		Dim anyAdded As Boolean = False
		Dim flagOkay As Boolean = True

		If TypeOf o Is clsVerbraucher AndAlso Not CType(o, clsVerbraucher).IsVerteilerplanGeeignet Then
			flagOkay = False
		End If

		' Already contained objects count as not added, so a repeated call returns False and
		' raises no notification.
		If o.VerteilerplanID <> -1 AndAlso o.VerteilerplanID = Me.ID AndAlso Me.Contains(o) Then
			flagOkay = False
		End If

		If flagOkay Then
			Add(o, notify)
			If TypeOf o Is VerteilerObjekt Then
				Dim vo As VerteilerObjekt = CType(o, VerteilerObjekt)
				' Only objects that already have a layout parent are placed in the VAP. Others
				' stay in the plan list only, and PruefeVAP reports them as not in the layout.
				If vo.VAPParentID <> VerteilerAufbauplan.VAPID_NichtZugeordnet Then
					VAP.Add(vo, vo.VAPPosition, notify)
				End If
			End If
			anyAdded = True
		End If
		Return anyAdded
	End Function

	''' <summary>
	''' Fügt eine Liste von Anlagenplanobjekten mittels <see cref="AddFromAnlagenplan"/> hinzu
	''' </summary>
	''' <returns>Gibt <c>True</c> zurück, wenn irgendein Element hinzugefügt wurde</returns>
	Public Function AddFromAnlagenplan(objects As IList(Of clsObjekt), Optional notify As Boolean = True) As Boolean
		Dim bAdded As Boolean = False
		For Each e In objects
			' Each element is added without notification, so at most one change event is raised
			' for the whole list. bAdded is True when at least one element was added.
			bAdded = bAdded Or AddFromAnlagenplan(e, False)
		Next
		If bAdded Then
			'zur Verdeutlichung implizit immer nur Änderungen an Elementen und NICHT Anzahl von Elementen
			If notify Then NotifyPropertyChanged("Elemente")
		End If
		Return bAdded
	End Function

	''' <summary>
	''' Prüft, ob die Ansicht des Aufbauplans sinnvoll ist. Optional wird ein Hinweis angezeigt.
	''' </summary>
	''' <param name="verbose">Gibt an, ob ein entsprechender Hinweis angezeigt werden soll.</param>
	''' <returns><c>True</c>, falls die Ansicht sinnvoll ist, ansonsten <c>False</c></returns>
	Public Function IsAllowedViewVAP(verbose As Boolean) As Boolean
		If Me.Elemente.Count = 0 Then
			If verbose Then KeineElementeHinweis()
			Return False
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' Prüft, ob die Ansicht des Stromlaufplans sinnvoll ist. Optional wird ein Hinweis angezeigt.
	''' </summary>
	''' <param name="verbose">Gibt an, ob ein entsprechender Hinweis angezeigt werden soll, wenn keine Elemente vorhanden sind.</param>
	''' <returns><c>True</c>, falls die Ansicht sinnvoll ist, ansonsten <c>False</c></returns>
	Public Function IsAllowedViewSLP(verbose As Boolean) As Boolean
		If Me.Elemente.Count = 0 Then
			If verbose Then KeineElementeHinweis()
			Return False
		ElseIf Not SLP.IsZusammenhaengend Then
			' This hint is shown regardless of verbose.
			InstromKernel.Anwendung.Hinweis(
				InstromKernel.Anwendung.Translate("Der Verteilerplan ist nicht zusammenhängend."),
				"Der Stromlaufplan kann nur angezeigt werden, wenn die Objekte des Verteilerplans einen zusammenhängenden Bereich definieren. Das bedeutet, dass auf dem Verbindungsweg zwischen zwei Objekten des Verteilerplans kein Objekt liegen darf, welches nicht zum Verteilerplan gehört.",
				System.Windows.MessageBoxButton.OK,
				Nothing
			)
			Return False
		Else
			Return True
		End If
	End Function

	Public Sub KeineElementeHinweis()
		InstromKernel.Anwendung.Hinweis(
			InstromKernel.Anwendung.Translate("Dem Verteilerplan sind noch keine Elemente zugewiesen."),
			"Bevor Sie den Aufbauplan bearbeiten können, müssen Sie dem gerade aktiven Verteilerplan zunächst einige Netzelemente zuweisen. Dazu müssen Sie die Elemente im Anlagenplan markieren und mithilfe des Kontextmenüs oder der Taste in der linken Leiste dem aktiven Verteilerplan zuordnen.",
			System.Windows.MessageBoxButton.OK,
			Nothing
		)
	End Sub

	'
	' FUNKTIONEN ZUR AUTOMATISCHEN FÜLLUNG DES VERTEILERPLANES
	'
	''' <summary>
	'''   Gibt anhand der Definitionen für richtigen Verteilerplan anhand des Quellelements alle anzuzeigenden Elemente zurück
	''' </summary>
	Public Shared Function GetUmgebung(netz As clsNetz, oSource As clsObjekt) As List(Of clsObjekt)
		Dim ret As New List(Of clsObjekt)
		Dim oHauptschalterSource As clsObjekt
		' Any other element is replaced by its Zweig. An element without a Zweig yields an empty
		' list.
		If Not (oSource.ClassID = clsDef.enmClassID.Verzweigung OrElse (oSource.ClassID = clsDef.enmClassID.Sammelschiene Or oSource.ClassID = clsDef.enmClassID.Zweig)) Then
			oSource = oSource.Zweig
		End If
		If oSource Is Nothing Then Return ret

		oHauptschalterSource = findUmgebungStart(oSource)
		' Falls back to the source itself when the backward walk accepted nothing.
		If oHauptschalterSource Is Nothing Then oHauptschalterSource = oSource

		netz.StartRecursion(oHauptschalterSource, AddressOf addToUmgebungHandler, 0, ret)

		Return ret
	End Function

	Private Shared Function addToUmgebungHandler(Objekt As clsObjekt, Level As Int16, param As Object, ByRef abbrechen As Boolean) As Boolean
		' The recursion hands the list over as Object, so any other type throws instead of being
		' silently ignored.
		If Not TypeOf param Is List(Of clsObjekt) Then
			Throw New ArgumentException("Ungültiger Parametertyp: Eine Objektliste wird benötigt.")
		End If

		'Netzobjekt selbst nicht aufnehmen, Rekursion fortsetzen
		If Objekt.ClassID = clsDef.enmClassID.vbNetz Then
			Return True
		End If

		'Rekursion abbrechen bei langen Leitungen
		If Objekt.ClassID = clsDef.enmClassID.Leitung AndAlso CType(Objekt, clsLeitung).Param_Laenge > REK_LEITUNG_LIMIT Then
			Return False
		End If

		CType(param, List(Of clsObjekt)).Add(Objekt)

		'Rekursion fortsetzen
		Return True
	End Function

	''' <summary>
	''' Walks from oQuelle towards the feed via Get_ConnectionIN and returns the furthest object
	''' accepted by backwardSearchCheck, or Nothing if none was accepted. The walk ends at a
	''' Leitung, at vbNetz, at any class not listed below, when no incoming connection is found, or
	''' at the first rejected object.
	''' </summary>
	Public Shared Function findUmgebungStart(oQuelle As clsObjekt) As clsObjekt
		Dim ioStartObjekt As clsObjekt = Nothing
		'ziehe Objekte hinzu, die näher an den Haupteinspeisungen sind
		Dim currentObjekt As clsObjekt = oQuelle
		While currentObjekt IsNot Nothing
			If Not backwardSearchCheck(currentObjekt, oQuelle, ioStartObjekt) Then Return ioStartObjekt
			Dim nextObjekt As clsObjekt = Nothing
			Select Case currentObjekt.ClassID
				Case clsDef.enmClassID.Leitung
				Case clsDef.enmClassID.vbNetz
					nextObjekt = Nothing
				Case clsDef.enmClassID.Sammelschiene
					Dim ss As clsZweig = CType(currentObjekt, clsZweig)
					Dim ssidx As Integer
					' Counts down from AnzahlObjekte to 1, so the branch object at index 1 is
					' checked last and, if accepted, becomes the start object.
					For ssidx = ss.AnzahlObjekte To 1 Step -1
						If Not backwardSearchCheck(ss.ZweigObjekt(ssidx), oQuelle, ioStartObjekt) Then Return ioStartObjekt
					Next
					If Not CType(currentObjekt, clsObjekt.IConnectIN).Get_ConnectionIN(nextObjekt) Then
						nextObjekt = Nothing
					End If
				Case clsDef.enmClassID.Zweig
					If Not CType(currentObjekt, clsObjekt.IConnectIN).Get_ConnectionIN(nextObjekt) Then
						nextObjekt = Nothing
					End If
				Case clsDef.enmClassID.Verzweigung
					If Not CType(currentObjekt, clsObjekt.IConnectIN).Get_ConnectionIN(nextObjekt) Then
						nextObjekt = Nothing
					End If
			End Select
			currentObjekt = nextObjekt
		End While
		Return ioStartObjekt
	End Function

	''' <summary>
	''' Decides whether o may become the start of the surroundings. Each accepted object overwrites
	''' ioStartObjekt, so the last accepted one wins. vbNetz and Sammelschiene are passed over
	''' without becoming the start. A Leitung longer than REK_LEITUNG_LIMIT stops the backward walk,
	''' except when it lies on the source's own Zweig.
	''' </summary>
	Private Shared Function backwardSearchCheck(o As clsObjekt, oQuelle As clsObjekt, ByRef ioStartObjekt As clsObjekt) As Boolean
		If o.ClassID = clsDef.enmClassID.vbNetz OrElse o.ClassID = clsDef.enmClassID.Sammelschiene Then
			Return True
		ElseIf o.ClassID = clsDef.enmClassID.Leitung Then
			Dim l As clsLeitung = CType(o, clsLeitung)
			If l.Zweig.ID <> oQuelle.ID AndAlso l.Param_Laenge > REK_LEITUNG_LIMIT Then
				Return False
			End If
		End If
		ioStartObjekt = o
		Return True
	End Function

	''' <summary>
	''' Setzt den Status aller im Anlagenplan enthaltenen Objekte des Verteilerplans und auch diejenigen, welche nur im Aufbauplan verfügbar sind (Klemmvorto etc.) komplett zurück
	''' </summary>
	Public Sub ResetStatusVAP()
		For Each el In _elements
			' Only elements implementing IVAP_Objekt carry a layout status.
			Dim v = TryCast(el, IVAP_Objekt)
			If v IsNot Nothing Then
				v.VAPStatus = VAPStatus.keiner
			End If
		Next
		For Each el In VAP.Elemente
			el.VAPStatus = VAPStatus.keiner
		Next
	End Sub

	''' <summary>
	''' Prüft die Positionierung der Objekte im Aufbauplan und gibt eine Liste von bemängelten Objekten zurück
	''' </summary>
	Public Function PruefeVAP() As List(Of VAP_Fehlereintrag)
		' Clears earlier statuses first, so objects corrected since the last run lose their error
		' mark.
		ResetStatusVAP()

		Dim res As New List(Of VAP_Fehlereintrag)

		'Positionierung eines Anlagenplanobjekts
		pruefePositionierungAnlagenplanobjekte(res)

		'Positionierung aller Aufbauplanobjekte
		pruefePositionierungVAPObjekte(res)

		'gegenseitige Überlappungen der Aufbauplanobjekte
		pruefeUeberlappung(res)

		'PE-Klemmenzahl
		pruefePEKlemmenzahl(res)

		'Setze Status aller Fehlerelemente auf "Fehler"
		For Each v In res
			' The PE entry carries no object and marks nothing.
			If v.Objekt IsNot Nothing Then
				v.Objekt.VAPStatus = VAPStatus.fehler
			End If
		Next

		'Status im Verteilerplan ändert sich => Update der Übersicht erwünscht (u. a. VAP-Icon)
		NotifyPropertyChanged("Elemente")

		Return res
	End Function

	Private Sub pruefePositionierungAnlagenplanobjekte(ioRes As List(Of VAP_Fehlereintrag))
		For Each el In _elements
			If TypeOf el Is VerteilerObjekt Then
				Dim vo As VerteilerObjekt = CType(el, VerteilerObjekt)
				'Prüfung, ob es überhaupt im VAP existiert
				If vo.VAPParentID < 0 Then
					ioRes.Add(New VAP_Fehlereintrag(vo, VAP_Pruefungsart.Platzierung, "nicht im Aufbauplan"))
				End If
				'Prüfung, ob Position < 0 ist oder Position+Breite/Höhe die Maße der Aufbaufläche überschreitet
				If vo.VAPPosition.X < 0 OrElse vo.VAPPosition.X + vo.VAPBreite > _VAP.Breite OrElse
					vo.VAPPosition.Y < 0 OrElse vo.VAPPosition.Y + vo.VAPHoehe > _VAP.Hoehe Then
					ioRes.Add(New VAP_Fehlereintrag(vo, VAP_Pruefungsart.Positionierung, "außerhalb der Aufbaufläche"))
				End If
				'Prüfung, ob Reiheneinbaumodul einem Verteilerfeld zugeordnet + auf Hutschiene platziert
				If vo.IsReiheneinbaumodul AndAlso vo.VAPParentID > 0 AndAlso Not TypeOf VAP.GetVAPParent(vo.VAPParentID) Is VAP_Verteilerfeld Then
					ioRes.Add(New VAP_Fehlereintrag(vo, VAP_Pruefungsart.AnordnungReiheneinbaumodul, "keinem Verteilerfeld zugeordnet / nicht auf Hutschiene platziert"))
				End If
				'Prüfung, ob Zähler auf Zählerplatz platziert
				If vo.ClassID = clsDef.enmClassID.Zaehler AndAlso vo.VAPParentID > 0 AndAlso Not TypeOf VAP.GetVAPParent(vo.VAPParentID) Is VAP_Zaehlerplatz Then
					ioRes.Add(New VAP_Fehlereintrag(vo, VAP_Pruefungsart.AnordnungZaehler, "nicht auf Zählerplatz platziert"))
				End If
			End If
		Next
	End Sub

	Private Sub pruefePositionierungVAPObjekte(ioRes As List(Of VAP_Fehlereintrag))
		For Each vo In VAP.Elemente
			If TypeOf vo Is AbstractVAPObject Then
				Dim vvo As AbstractVAPObject = CType(vo, AbstractVAPObject)
				'Prüfung, ob Position < 0 ist oder Position+Breite/Höhe die Maße der Aufbaufläche überschreitet
				If vvo.VAPPosition.X < 0 OrElse vvo.VAPPosition.X + vvo.VAPBreite > _VAP.Breite OrElse
					vvo.VAPPosition.Y < 0 OrElse vvo.VAPPosition.Y + vvo.VAPHoehe > _VAP.Hoehe Then
					ioRes.Add(New VAP_Fehlereintrag(vvo, VAP_Pruefungsart.Positionierung, "außerhalb der Aufbaufläche"))
				End If
				'Prüfung, ob Reiheneinbaumodul einem Verteilerfeld zugeordnet + auf Hutschiene platziert
				If vvo.IsReiheneinbaumodul Then
					Dim parent As AbstractVAPObject = VAP.GetVAPParent(vvo.VAPParentID)
					' Unlike the plan objects above, a layout module without any parent is
					' reported too.
					If parent Is Nothing OrElse Not TypeOf parent Is VAP_Verteilerfeld Then
						ioRes.Add(New VAP_Fehlereintrag(vvo, VAP_Pruefungsart.AnordnungReiheneinbaumodul, "keinem Verteilerfeld zugeordnet / nicht auf Hutschiene platziert"))
					End If
				End If
				'Prüfung, ob bei Verteilerfeldern alle Reiheneinbaumodule auf der Hutschiene liegen
				If TypeOf vvo Is VAP_Verteilerfeld Then
					CType(vvo, VAP_Verteilerfeld).PruefeAnordnungHutschiene(ioRes)
				End If
			End If
		Next
	End Sub

	Private Sub pruefeUeberlappung(ioRes As List(Of VAP_Fehlereintrag))
		'dies scheint mir die effizienteste Methode zu sein, zunächst die zu prüfenden Objekte auszuwählen und doppelte Prüfungen zu vermeiden
		Dim l As New List(Of IVAP_Objekt)

		'Verteilerfelder, Zählerplätze und allgemeine Komponenten, die keine Reiheneinbaumodule sind
		For Each v In VAP.Elemente
			If TypeOf v Is VAP_Verteilerfeld OrElse TypeOf v Is VAP_Zaehlerplatz Then
				l.Add(v)
			ElseIf TypeOf v Is VAP_AllgKomponente AndAlso Not v.IsReiheneinbaumodul Then
				l.Add(v)
			End If
		Next

		'Anlagenplanobjekte, die direkt auf die Aufbaufläche platziert sind (alle anderen werden als Complex-Objects bei Verteilerfeldern, Klemmenreihen etc. geprüft)
		For Each o In _elements
			If TypeOf o Is VerteilerObjekt Then
				Dim v As VerteilerObjekt = CType(o, VerteilerObjekt)
				' Objects with VAPParentID -1 are not in the layout and take no part in the
				' overlap test.
				If v.VAPParentID >= 0 AndAlso Not v.ClassID = clsDef.enmClassID.Zaehler AndAlso Not v.IsReiheneinbaumodul Then
					l.Add(o)
				End If
			End If
		Next

		' Pairs are taken with j > i, so each pair is tested once; for 10 objects that is 45
		' tests.
		For i = 1 To l.Count
			Dim sourceModul As IVAP_Objekt = l.Item(i - 1)
			For j = i + 1 To l.Count
				Dim testModul As IVAP_Objekt = l.Item(j - 1)
				'Test: Überlappung?
				Dim bDoesNotOverlap As Boolean = False
				' Shared edges are not an overlap: a module at X = 0 with width 100 and one at X =
				' 100 pass, since 0 + 100 <= 100.
				If testModul.VAPPosition.X + testModul.VAPBreite <= sourceModul.VAPPosition.X Then
					'testModul komplett links von sourceModul
					bDoesNotOverlap = True
				ElseIf testModul.VAPPosition.X >= sourceModul.VAPPosition.X + sourceModul.VAPBreite Then
					'testModul komplett rechts von sourceModul
					bDoesNotOverlap = True
				ElseIf testModul.VAPPosition.Y + testModul.VAPHoehe <= sourceModul.VAPPosition.Y Then
					'testModul komplett oberhalb von sourceModul
					bDoesNotOverlap = True
				ElseIf testModul.VAPPosition.Y >= sourceModul.VAPPosition.Y + sourceModul.VAPHoehe Then
					'testModul komplett unterhalb von sourceModul
					bDoesNotOverlap = True
				End If

				' Each overlap produces two entries, one per object, so both are marked as faulty
				' afterwards.
				If Not bDoesNotOverlap Then
					'Fehler condition satisfied
					If TypeOf testModul Is VerteilerObjekt Then
						Dim vtestModul As VerteilerObjekt = CType(testModul, VerteilerObjekt)
						ioRes.Add(New VAP_Fehlereintrag(sourceModul, VAP_Pruefungsart.Ueberlappung, "Überlappung mit " & vtestModul.ClassName & " " & vtestModul.Param_Name))
					Else
						Dim vtestModul As AbstractVAPObject = CType(testModul, AbstractVAPObject)
						ioRes.Add(New VAP_Fehlereintrag(sourceModul, VAP_Pruefungsart.Ueberlappung, "Überlappung mit " & vtestModul.ClassName & " " & vtestModul.Bezeichnung))
					End If

					If TypeOf sourceModul Is VerteilerObjekt Then
						Dim vsourceModul As VerteilerObjekt = CType(sourceModul, VerteilerObjekt)
						ioRes.Add(New VAP_Fehlereintrag(testModul, VAP_Pruefungsart.Ueberlappung, "Überlappung mit " & vsourceModul.ClassName & " " & vsourceModul.Param_Name))
					Else
						Dim vsourceModul As AbstractVAPObject = CType(sourceModul, AbstractVAPObject)
						ioRes.Add(New VAP_Fehlereintrag(testModul, VAP_Pruefungsart.Ueberlappung, "Überlappung mit " & vsourceModul.ClassName & " " & vsourceModul.Bezeichnung))
					End If
				End If
			Next
		Next
	End Sub

	Private Sub pruefePEKlemmenzahl(ioRes As List(Of VAP_Fehlereintrag))
		Dim klemmenVorhanden As Integer = VAP.GetPEKlemmenCount()
		Dim klemmenErforderlich As Integer = SLP.GetPEKlemmenCountErforderlich()
		' Equal counts pass. The entry has no object because the shortage concerns the whole
		' board.
		If klemmenErforderlich > klemmenVorhanden Then
			ioRes.Add(New VAP_Fehlereintrag(Nothing, VAP_Pruefungsart.PEKlemmenzahl, "Erforderlich: " & klemmenErforderlich & ", Vorhanden: " & klemmenVorhanden))
		End If
	End Sub
	'
	' SONSTIGES

	Private Sub VAP_Changed(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
	End Sub

	Private Sub VAPElement_Changed(sender As Object, args As EventArgs)
	End Sub


	''' <summary>
	''' Datentyp zur Übergabe aller relevanten Parameter zum Druck des Aufbauplans (VAP) oder Stromlaufplans (SLP)
	''' </summary>
	Public Class PrintParams
		''' <summary>
		''' Bezeichung der Papiergröße
		''' </summary>
		Public Property Papiergroesse As String
		''' <summary>
		''' Ausrichtung des Papiers. Möglich sind die Werte "Q" und "P"
		''' </summary>
		Public Property Ausrichtung As String
		''' <summary>
		''' Zoomfaktor für den Druck
		''' </summary>
		Public Property Zoom As Double

		Public Sub New()
			Papiergroesse = "A4"
			Ausrichtung = "Q"
			Zoom = 1
		End Sub
	End Class

	''' <summary>
	''' Created together with the instance, so LoadFromDB and SaveToDB use them without a Nothing
	''' check. The defaults A4, "Q" and zoom 1 apply until a plan is loaded.
	''' </summary>
	Private _VAPPrintParams As New PrintParams
	Private _SLPPrintParams As New PrintParams
End Class
