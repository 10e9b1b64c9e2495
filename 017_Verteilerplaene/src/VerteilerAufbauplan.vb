Imports System.Windows
Imports System.ComponentModel
Imports Netzeditor
''' <summary>
''' Instanz eines Aufbauplans
''' </summary>
''' <remarks></remarks>
Public Class VerteilerAufbauplan
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Parent ID marker for an element not shown on the plan. Remove sets it, and FindByPosition
    ''' skips plant objects that carry it.
    ''' </summary>
    Public Const VAPID_NichtZugeordnet As Integer = -1 'Kennung unplatziert
    ''' <summary>
    ''' Parent ID marker for an element placed directly on the board rather than in a container. VAP
    ''' IDs therefore start at 1 so they never clash with these markers.
    ''' </summary>
    Public Const VAPID_FreiPlatziert As Integer = 0 'Kennung frei platziert
    Private _verteilerplan As Verteilerplan = Nothing
    Private _elements As New List(Of Netzeditor.IVAP_Objekt)

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Public Event ElementChanged As EventHandler
    ''' <summary>
    ''' Arbeitsbereich des Plans
    ''' </summary>
    ''' <remarks></remarks>
    Private _zoomFactor As Double = 1.0
    Private _minSize As New Size(1, 1)
    Private _showRasterPoints As Boolean = True
    Private _rasterOffset As New Point(20, 20)
    Private _snapToRaster As Boolean = True
    Private _IsAchsenVisible As Boolean = True
    Private _Groesse As New Size(800, 800)

#Region "EigensachaftennDB"
    Public Property Breite As Double
        Get
            Return _Groesse.Width
        End Get
        Set(value As Double)
            ' Setting the same value raises no notification.
            If value <= 0 Then Throw New ArgumentException("Breite muss positiv sein.")

            If value <> _Groesse.Width Then
                _Groesse.Width = value
                NotifyPropertyChanged("Breite")
            End If
        End Set
    End Property
    Public Property Hoehe As Double
        Get
            Return _Groesse.Height
        End Get
        Set(value As Double)
            If value <= 0 Then Throw New ArgumentException("Höhe muss positiv sein.")

            If value <> _Groesse.Height Then
                _Groesse.Height = value
                NotifyPropertyChanged("Hoehe")
            End If
        End Set
    End Property
#End Region

#Region "Eigenschaften Planelemente"
    Public ReadOnly Property Elemente As IList(Of IVAP_Objekt)
        Get
            ' A read-only view of the live list. Changes must go through Add and Remove so the
            ' change handlers stay in step.
            Return _elements.AsReadOnly()
        End Get
    End Property
    Public ReadOnly Property Verteilerplan As Verteilerplan
        Get
            Return Me._verteilerplan
        End Get
    End Property
#End Region

#Region "Eigenschaften AufbauplanEditor"
    Public Property ZoomFactor As Double
        Get
            Return _zoomFactor
        End Get
        Set(ByVal value As Double)
            ' Zoom is clamped to the range 0.01 to 10.
            If value < 0.01 Then value = 0.01
            If value > 10.0 Then value = 10.0

            If value <> _zoomFactor Then
                _zoomFactor = value
                NotifyPropertyChanged("ZoomFactor")
            End If
        End Set
    End Property

    Public Property ShowRasterPoints As Boolean
        Get
            Return _showRasterPoints
        End Get
        Set(ByVal value As Boolean)
            If value <> _showRasterPoints Then
                _showRasterPoints = value
                NotifyPropertyChanged("ShowRasterPoints")
            End If
        End Set
    End Property

    Public Property SnapToRaster As Boolean
        Get
            Return _snapToRaster
        End Get
        Set(ByVal value As Boolean)
            If value <> _snapToRaster Then
                _snapToRaster = value
                NotifyPropertyChanged("SnapToRaster")
            End If
        End Set
    End Property

    Public Property RasterOffset As Point
        Get
            Return _rasterOffset
        End Get
        Set(ByVal value As Point)
            If value <> _rasterOffset Then
                _rasterOffset = value
                NotifyPropertyChanged("RasterOffset")
            End If
        End Set
    End Property
    Public Property IsAchsenVisible As Boolean
        Get
            Return _IsAchsenVisible
        End Get
        Set(ByVal value As Boolean)
            If value <> _IsAchsenVisible Then
                _IsAchsenVisible = value
                NotifyPropertyChanged("IsAchsenVisible")
            End If
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Konstruktor zu einem Verteilerplan
    ''' </summary>
    ''' <param name="v"></param>
    ''' <remarks></remarks>
    Sub New(v As Verteilerplan)
        Me._verteilerplan = v
    End Sub

#Region "Hinzufügen und Entfernen von Elementen"
    ''' <summary>
    ''' Anlagenobjekte und VAP-Objekte hinzufügen
    ''' </summary>
    ''' <param name="o">Das Anlagenobjekt oder VAP-Objekt</param>
    ''' <param name="pt">Die Postion im Verteilerplan</param>
    ''' <returns>True, wenn das Element erfolgreich platziert wurde, False sonst</returns>
    ''' <remarks>Besitzt das Anlagenobjekt oder VAP-Objekt bereits eine Referenz zu diesem Plan, überspringen wir das Anfügen. 
    ''' Fehler werden durch ArgumentException angezeigt</remarks>
    Public Function Add(ByVal o As Netzeditor.IVAP_Objekt, ByVal pt As Point, Optional notify As Boolean = True) As Boolean
        If o Is Nothing Then Throw New ArgumentNullException("Objekt")
        If o.VerteilerplanID <> _verteilerplan.ID Then Throw New ArgumentException("Das Element gehört nicht zu diesem Verteilerplan")
        Dim bAdded As Boolean = False

        If TypeOf (o) Is AbstractVAPObject Then
            bAdded = addVAPObjekt(DirectCast(o, AbstractVAPObject), pt)
        ElseIf TypeOf (o) Is Netzeditor.VerteilerObjekt Then
            bAdded = addAnlagenobjekt(DirectCast(o, Netzeditor.VerteilerObjekt), pt)
        Else
            Throw New ArgumentException("Unbekannter Objekttyp")
        End If

        ' A repeated Add of an element already in the list only places it again. The Contains
        ' check stops a second list entry and a second PropertyChanged subscription.
        If bAdded AndAlso Not _elements.Contains(o) Then
            o.VAPStatus = VAPStatus.Bewegen
            Me._elements.Add(o)
            ' The element must implement INotifyPropertyChanged, or DirectCast throws after the
            ' element has already been added to the list.
            AddHandler DirectCast(o, ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Element_Changed
            If notify Then NotifyPropertyChanged("Elemente")
        End If

        Return bAdded
    End Function
    Private Function isVAPIDUnique(ByVal id As Integer) As Boolean
        Return _elements.Where(Function(o) TypeOf (o) Is AbstractVAPObject AndAlso DirectCast(o, AbstractVAPObject).VAPID = id).Count() = 0
    End Function
    Private Function addVAPObjekt(ByVal o As AbstractVAPObject, ByVal pt As Point) As Boolean
        ' IDs 0 and -1 are reserved as parent markers, so a VAP ID must be 1 or more.
        If o.VAPID <= 0 Then Throw New ArgumentException("VAP-Objekt besitzt keine gültige ID.")
        ' Skipped for an element already in the list, because the check would find the element
        ' itself.
        If Not _elements.Contains(o) AndAlso Not isVAPIDUnique(o.VAPID) Then Throw New ArgumentException("VAP-Objekt besitzt keine eindeutige ID.")
        Dim bAdded As Boolean = False

        If o.IsReiheneinbaumodul Then
            'Ziel-Verteilerfeld suchen
            bAdded = PlaceReiheneinbaumodul(o, pt)
        Else
            'Keine besonderen Bedingungen, Element beliebig platzieren
            o.VAPPosition = pt
            bAdded = True
        End If
        Return bAdded
    End Function

    Private Function addAnlagenobjekt(ByVal o As Netzeditor.VerteilerObjekt, ByVal pt As Point) As Boolean
        Dim rcObjekt As New Rect(pt.X, pt.Y, o.VAPBreite, o.VAPHoehe)
        ' Example: pt (100, 40) with width 60 and height 90 gives midpoint (130, 85).
        Dim ptMidPoint As New Point(rcObjekt.Left + (rcObjekt.Width / 2), rcObjekt.Top + (rcObjekt.Height / 2))
        Dim bAdded As Boolean = False

        If o.IsReiheneinbaumodul Then
            bAdded = PlaceReiheneinbaumodul(o, pt)
        ElseIf o.ClassID = Netzeditor.clsDef.enmClassID.Zaehler Then
            'Bei Zählern prüfen wir zunächst, ob an der Position schon ein Zählerplatz ist
            Dim objects As List(Of Netzeditor.IVAP_Objekt) = Me.FindByPosition(ptMidPoint.X, ptMidPoint.Y, True, False)
            For Each oFound As Netzeditor.IVAP_Objekt In objects
                If oFound IsNot Nothing AndAlso TypeOf oFound Is VAP_Zaehlerplatz Then
                    bAdded = DirectCast(oFound, VAP_Zaehlerplatz).SetZaehler(DirectCast(o, Netzeditor.clsZaehler))
                End If
            Next
        Else
            'Keine besonderen Bedingungen, Element beliebig platzieren
            o.VAPPosition = pt
            ' 0 marks the meter-less plant object as freely placed.
            o.VAPParentID = VAPID_FreiPlatziert
            bAdded = True
        End If
        Return bAdded
    End Function
    Public Function GetNextVAPID() As Integer
        'Berechne den nächsten freien ID
        Dim ids As List(Of Integer) = (From o As Netzeditor.IVAP_Objekt In Me._elements Where TypeOf (o) Is AbstractVAPObject Select DirectCast(o, AbstractVAPObject).VAPID).ToList()
        ' IDs are not reused: for IDs {1, 2, 5} the result is 6. An empty plan starts at 1.
        If ids.Count = 0 Then Return 1
        Return ids.Max() + 1
    End Function
    ''' <summary>
    ''' Entfernt das Objekt aus dem Aufbauplan
    ''' </summary>
    ''' <param name="o">Der Netzeditorteil</param>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal o As Netzeditor.IVAP_Objekt, Optional notify As Boolean = True, Optional verbose As Boolean = True)
        If _elements.Contains(o) Then
            If verbose Then
                If TypeOf (o) Is VAP_Verteilerfeld Then
                    'Bei Verteilerfeldern, um zu löschende Geräte mit löschen, sofern verbose aktiv
                    With DirectCast(o, VAP_Verteilerfeld)
                        If .NumChildren > 0 Then
                            ' Cancel leaves the field, its devices and the list unchanged.
                            If InstromKernel.Anwendung.Rueckfrage("Löschen des Verteilerfeldes", "Auch die Geräte auf dem Verteilerfeld werden entfernt.", MessageBoxButton.OKCancel, Nothing) = MessageBoxResult.Cancel Then Exit Sub
                            .Clear()
                        End If
                    End With
                ElseIf TypeOf (o) Is VAP_Zaehlerplatz AndAlso DirectCast(o, VAP_Zaehlerplatz).HasZaehler Then
                    'Bei Zählerplätzen, auch den Zähler entfernen, sofern verbose aktiv
                    If InstromKernel.Anwendung.Rueckfrage("Löschen des Zählerplatzes", "Auch der Zähler auf dem Zählerplatz wird entfernt.", MessageBoxButton.OKCancel, Nothing) = MessageBoxResult.Cancel Then Exit Sub
                    DirectCast(o, VAP_Zaehlerplatz).RemoveZaehler()
                End If
            End If
            _elements.Remove(o)
            ' -1 marks the object as unplaced, so FindByPosition no longer finds plant objects
            ' removed this way.
            o.VAPParentID = VAPID_NichtZugeordnet
            RemoveHandler DirectCast(o, ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Element_Changed
            If notify Then NotifyPropertyChanged("Elemente")
        End If
    End Sub
    ''' <summary>
    ''' Entfernt alle elemente aus der Liste
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAll()
        'Einzeln entfernen
        For Each o As Netzeditor.IVAP_Objekt In _elements.ToList()
            ' Notify is off so that only one Elemente notification is raised after the loop.
            Remove(o, False)
        Next
        'Dann fertig
        NotifyPropertyChanged("Elemente")
    End Sub
    Private Sub NotifyPropertyChanged(ByVal prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub
    Public Function Contains(ByVal o As Netzeditor.IVAP_Objekt) As Boolean
        If o Is Nothing Then Return False
        Return _elements.Contains(o)
    End Function
    ''' <summary>
    ''' Prüft, ob ein Objekt VerteilerplanIDs besitzt, die auf nicht existente Verteilerpläne verweisen. Diese werden gelöscht
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearInvalidObjects()
        ' Runs backwards because Remove shrinks the list while iterating.
        For i As Integer = _elements.Count - 1 To 0 Step -1
            Dim o As Netzeditor.IVAP_Objekt = _elements(i)
            If o.VerteilerplanID <> Me.Verteilerplan.ID Then
                ' Silent removal: no prompt, and the children of fields or meters on meter places
                ' are not cleared.
                Remove(o, False, False)
            End If
        Next
    End Sub
#End Region


    ''' <summary>
    ''' Findet das Elternobjekt mit der angegebenen VAPID
    ''' </summary>
    ''' <param name="idParent"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetVAPParent(ByVal idParent As Integer) As AbstractVAPObject
        For Each o As Netzeditor.IVAP_Objekt In _elements
            If TypeOf (o) Is AbstractVAPObject AndAlso DirectCast(o, AbstractVAPObject).VAPID = idParent Then
                Return DirectCast(o, AbstractVAPObject)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Sucht alle Elemente, die die angegebene x und y Koordinaten beinhalten. Es werden nur Objekte beachtet, die im Damen vorhanden sind
    ''' </summary>
    ''' <param name="x_mm">x-Koordinate in mm</param>
    ''' <param name="y_mm">y-Koordinate in mm</param>
    ''' <param name="bVAPObjekte">Wenn true, werden VAPObjekt-basierte Instanzen gesucht</param>
    ''' <param name="bAnlagenObjekte">Wenn true, werden Anlagenobjekt-basierte Instanzen gesucht</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindByPosition(ByVal x_mm As Double, ByVal y_mm As Double, Optional bVAPObjekte As Boolean = True, Optional bAnlagenObjekte As Boolean = True, Optional VAPClassToIgnore As Type = Nothing) As List(Of Netzeditor.IVAP_Objekt)
        Dim result As New List(Of Netzeditor.IVAP_Objekt)

        'Anlagenobjekte suchen ("Überlagert", komponenten sind verdeckt)
        If bAnlagenObjekte Then
            For Each o As Netzeditor.IVAP_Objekt In _elements
                If TypeOf (o) Is Netzeditor.VerteilerObjekt Then
                    Dim ao As Netzeditor.VerteilerObjekt = DirectCast(o, Netzeditor.VerteilerObjekt)
                    ' Only plant objects with a parent ID of 0 or more are hit-tested. Elements
                    ' marked -1 by Remove are ignored.
                    If ao.VAPParentID >= 0 Then 'Nur am Plan dargestellte Objekte
                        ' Rect.Contains counts the edges as inside, so a point on a shared border
                        ' hits both elements. Rect throws on a negative width or height.
                        Dim rcObjekt As New Rect(ao.VAPPosition.X, ao.VAPPosition.Y, ao.VAPBreite, ao.VAPHoehe)
                        If rcObjekt.Contains(x_mm, y_mm) Then result.Add(ao)
                    End If
                End If
            Next
        End If
        'VAP-Objekte suchen
        If bVAPObjekte Then
            ' Results come out in a fixed order: plant objects first, then other VAP objects (pass
            ' 1), then general components (pass 2), then distribution fields and meter places
            ' (pass 3). Callers that take the first match of a type depend on this order.
            For iScanPass As Integer = 1 To 3
                For Each o As Netzeditor.IVAP_Objekt In _elements
                    ' The type must match exactly, so subclasses of VAPClassToIgnore are still
                    ' searched. With Nothing, no element is skipped.
                    If o.GetType() Is VAPClassToIgnore Then Continue For
                    If TypeOf (o) Is AbstractVAPObject Then
                        Dim vap As AbstractVAPObject = DirectCast(o, AbstractVAPObject)
                        'In welchem Scanpass können wir dieses Element suchen
                        Dim bSearchElement As Boolean = False
                        If iScanPass = 3 Then
                            bSearchElement = TypeOf (vap) Is VAP_Verteilerfeld OrElse TypeOf (vap) Is VAP_Zaehlerplatz
                        ElseIf iScanPass = 2 Then
                            bSearchElement = TypeOf (vap) Is VAP_AllgKomponente
                        Else
                            bSearchElement = (Not TypeOf (vap) Is VAP_Verteilerfeld) AndAlso (Not TypeOf (vap) Is VAP_Zaehlerplatz) AndAlso (Not TypeOf (vap) Is VAP_AllgKomponente)
                        End If

                        If bSearchElement Then
                            Dim rcObjekt As New Rect(vap.VAPPosition.X, vap.VAPPosition.Y, vap.VAPBreite, vap.VAPHoehe)
                            If rcObjekt.Contains(x_mm, y_mm) Then result.Add(vap)
                        End If
                    End If
                Next
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gibt die Anzahl der PE-Klemmen im Aufbauplan zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPEKlemmenCount() As Integer
        Dim cnt As Integer = 0
        For Each o As Netzeditor.IVAP_Objekt In _elements
            If TypeOf (o) Is VAP_Klemmenblock Then
                With DirectCast(o, VAP_Klemmenblock)
                    ' Only PE blocks count. The result is the sum of their terminals, 0 if there
                    ' are none.
                    If .Typ = VAP_KlemmenblockTyp.PE Then cnt += .AnzahlKlemmen
                End With
            End If
        Next
        Return cnt
    End Function

#Region "Laden und Speichern"
    ''' <summary>
    ''' Lädt die in der Datenbank gespeicherten Objekte aus VAPObjekt
    ''' </summary>
    ''' <param name="DB">Die Datenbankverbindung</param>
    ''' <returns>True, wenn erfolgreich</returns>
    ''' <remarks></remarks>
    Public Function LoadObjectsFromDB(ByVal DB As SyviNor.clsDatabase)
        'Objekte aus VAPObjekt laden
        Dim strSQL As String = "SELECT * FROM VAPObjekt WHERE SpgFallID = " & Me.Verteilerplan.Anlagenplan.AnlagenID & " AND PlanID = " & Me.Verteilerplan.ID
        Dim rd As System.Data.OleDb.OleDbDataReader = DB.GetDataReader(strSQL)
        'Erstmal Objekte alle Objektes initialisieren
        Dim objects As New List(Of AbstractVAPObject)
        Try
            While rd.Read()
                Dim classID As Integer? = SyviNor.clsDatabase.IntegerAuslesen(rd, "ClassID")
                Dim objectID As Integer = SyviNor.clsDatabase.IntegerAuslesen(rd, "ObjektID", -1)
                ' This ID lies above those of the elements already in the plan and of rows read
                ' earlier in this loop.
                If objectID = -1 Then objectID = Math.Max(GetNextVAPID(), If(objects.Count = 0, 1, objects.Max(Function(x) x.VAPID) + 1))
                'Eigenschaften
                Dim o As AbstractVAPObject = AbstractVAPObject.Create(CType(classID.Value, AbstractVAPObject.VAPIDs), objectID, Verteilerplan.ID)
                o.Bezeichnung = SyviNor.clsDatabase.StringAuslesen(rd, "Name", "")
                o.VAPHoehe = SyviNor.clsDatabase.DoubleAuslesen(rd, "Hoehe", 0)
                o.VAPBreite = SyviNor.clsDatabase.DoubleAuslesen(rd, "Breite", 0)
                o.VAPPosition = New Point(SyviNor.clsDatabase.DoubleAuslesen(rd, "PosX", 0), SyviNor.clsDatabase.DoubleAuslesen(rd, "PosY", 0))
                o.Hersteller = SyviNor.clsDatabase.StringAuslesen(rd, "Hersteller", "")
                o.Artikeltyp = SyviNor.clsDatabase.StringAuslesen(rd, "Typbezeichnung", "")
                o.Zusatzinfo = SyviNor.clsDatabase.StringAuslesen(rd, "Zusatzinfo", "")
                objects.Add(o)
            End While
            'Elemente erst mal einordnen
            For Each o As AbstractVAPObject In objects
                If Not TypeOf (o) Is VAP_AllgKomponente Then
                    ' Notify is off, so loading raises no Elemente notification.
                    Add(o, o.VAPPosition, False)
                End If
            Next
            'dann allg. Komponenten einrücken
            For Each o As AbstractVAPObject In objects
                If TypeOf (o) Is VAP_AllgKomponente Then
                    Add(o, o.VAPPosition, False)
                End If
            Next
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, strSQL, False)
            Return False
        Finally
            ' The reader is closed on success and on failure.
            rd.Close()
        End Try
    End Function
    ''' <summary>
    ''' Sichert die Objekte in eine Datenbank
    ''' </summary>
    ''' <param name="DB">Die Datenbankverbindung</param>
    ''' <returns>True, wenn erfolgreich</returns>
    ''' <remarks></remarks>
    Public Function SaveObjectsToDB(ByVal DB As SyviNor.clsDatabase) As Boolean
        Try
            For Each o As IVAP_Objekt In _elements
                'nur VAP-Objekte werden lokal gespeichert (Anlagenobjekte werden extern platziert)
                If TypeOf (o) Is AbstractVAPObject Then
                    Dim obj As AbstractVAPObject = DirectCast(o, AbstractVAPObject)
                    Dim PL As New SyviNor.clsDatabase.clsParameterListe
                    PL.Add("SpgFallID", Me.Verteilerplan.Anlagenplan.AnlagenID)
                    PL.Add("PlanID", obj.VerteilerplanID)
                    PL.Add("ClassID", obj.ClassID)
                    PL.Add("ObjektID", obj.VAPID)
                    PL.Add("Hoehe", obj.VAPHoehe)
                    PL.Add("Breite", obj.VAPBreite)
                    PL.Add("PosX", obj.VAPPosition.X)
                    PL.Add("PosY", obj.VAPPosition.Y)
                    ' Empty or missing texts are stored as a single space.
                    PL.AddString("Name", If(String.IsNullOrEmpty(obj.Bezeichnung), " ", obj.Bezeichnung))
                    PL.AddString("Hersteller", If(String.IsNullOrEmpty(obj.Hersteller), " ", obj.Hersteller))
                    PL.AddString("Typbezeichnung", If(String.IsNullOrEmpty(obj.Artikeltyp), " ", obj.Artikeltyp))
                    PL.AddString("Zusatzinfo", If(String.IsNullOrEmpty(obj.Zusatzinfo), " ", obj.Zusatzinfo))
                    ' Stops at the first failed insert. Rows already inserted stay in the table.
                    If DB.Insert("VAPObjekt", PL) <= 0 Then Return False
                End If
            Next
            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Platziert ein Reiheneinbaumodul, ermittelt das Verteilerfeld an der Mitte des Objekts und fügt es ein. 
    ''' </summary>
    ''' <param name="o">Das Reiheneinbaumodul</param>
    ''' <param name="pt">Die Position der linken oberen Ecke</param>
    ''' <returns>True, wenn erfolgreich platziert, False sonst</returns>
    ''' <remarks>Es muss sichergestellt sein, dass es sich um ein Reiheneinbaumodul handelt.</remarks>
    Private Function PlaceReiheneinbaumodul(ByVal o As Netzeditor.IVAP_Objekt, ByVal pt As Point) As Boolean
        If o.IsReiheneinbaumodul = False Then Throw New ArgumentException("Reiheneinbaumodul erforderlich")

        Dim rcObjekt As New Rect(pt.X, pt.Y, o.VAPBreite, o.VAPHoehe)
        Dim ptMidPoint As New Point(rcObjekt.Left + (rcObjekt.Width / 2), rcObjekt.Top + (rcObjekt.Height / 2))
        Dim ot As Type
        'Zielverteilerfeld an der Stelle ermitteln. 
        ot = o.GetType()
        ' The module goes to the first distribution field under its midpoint. Fields come last in
        ' the FindByPosition order, so any field there is used.
        Dim objects As List(Of Netzeditor.IVAP_Objekt) = Me.FindByPosition(ptMidPoint.X, ptMidPoint.Y, True, False)
        For Each oFound As Netzeditor.IVAP_Objekt In objects
            If oFound IsNot Nothing AndAlso TypeOf oFound Is VAP_Verteilerfeld Then
                'Auf dem Feld platzieren
                DirectCast(oFound, VAP_Verteilerfeld).AddChild(o, pt)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Korrigiert einen Punkt auf eine Rasterposition
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RasterKorrektur(ByVal pt As Point) As Point
        If Not Me.SnapToRaster Then Return pt
        ' RasterOffset acts as the grid spacing and must be non-zero in both axes, or the result
        ' becomes NaN or infinite. Example with (20, 20): (33, 47) becomes (40, 40). Math.Round
        ' rounds halves to even, so 10 becomes 0 and 30 becomes 40.
        Return New Point(Math.Round(pt.X / Me.RasterOffset.X) * Me.RasterOffset.X, Math.Round(pt.Y / Me.RasterOffset.Y) * Me.RasterOffset.Y)
    End Function

    ''' <summary>
    ''' Verschiebt alle Elemente innerhalb der Aufbaufläche, die nicht eingebaut sind.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AutoVerschiebenAufPlatte(ByVal ownerWindow As Window)
        ' Asks first. Any answer other than Yes leaves all elements where they are.
        If InstromKernel.Anwendung.Rueckfrage("Einige Elemente des Verteilerplans sind außerhalb der Aufbaufläche platziert.", "Sollen diese Elemente automatisch in die Aufbaufläche verschoben werden?.", MessageBoxButton.YesNo, ownerWindow) <> MessageBoxResult.Yes Then Return
        Dim bMoved As Boolean = False
        For Each o In Me.Elemente
            ' Modular devices and meters are skipped because their position follows their field or
            ' meter place.
            If o.IsReiheneinbaumodul Then Continue For 'Reiheneinbaumodule bleiben unberührt
            If TypeOf (o) Is Netzeditor.clsZaehler Then Continue For 'Auch Zähler
            If o.VAPPosition.X >= 0 AndAlso o.VAPPosition.X + o.VAPBreite <= Me.Breite AndAlso
               o.VAPPosition.Y >= 0 AndAlso o.VAPPosition.Y + o.VAPHoehe <= Me.Hoehe Then Continue For

            'Verschiebung erforderlich
            'Randabstand
            Dim ptDelta As New Point(0, 0)
            ' Only one edge per axis is corrected. An element wider than the board ends up at X =
            ' 0 and still overflows on the right.
            If o.VAPPosition.X < 0 Then
                ptDelta.X = -o.VAPPosition.X
            ElseIf o.VAPPosition.X + o.VAPBreite > Me.Breite Then
                ' Example: Breite 800, X 760, width 60 gives a delta of -20, so X becomes 740.
                ptDelta.X = -(o.VAPPosition.X + o.VAPBreite - Me.Breite)
            End If
            If o.VAPPosition.Y < 0 Then
                ptDelta.Y = -o.VAPPosition.Y
            ElseIf o.VAPPosition.Y + o.VAPHoehe > Me.Hoehe Then
                ptDelta.Y = -(o.VAPPosition.Y + o.VAPHoehe - Me.Hoehe)
            End If
            o.VAPPosition += CType(ptDelta, Vector) 'Zum Rand verschieben
            bMoved = True
        Next

        If bMoved Then
            NotifyPropertyChanged("Elemente")
        End If
    End Sub
    ''' <summary>
    ''' Hier wird ein Element entfernt, wenn es eingebaut wurde.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub Element_Changed(ByVal sender As Object, ByVal args As PropertyChangedEventArgs)
        If args.PropertyName = "IsReiheneinbaumodul" Then
            ' Any change of IsReiheneinbaumodul takes the element off the plan. Verbose is on, so
            ' prompts may appear.
            Remove(DirectCast(sender, IVAP_Objekt))
        End If
        ' Raised for every property change of an element, including after the removal above.
        RaiseEvent ElementChanged(Me, New EventArgs())
    End Sub
End Class
