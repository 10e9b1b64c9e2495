' Keeps one electrical network as a tree that starts at a feed-in object (clsNetzeinspeisung). Its
' output terminal 1 leads to a distribution, whose numbered outputs lead to branches, consumers
' and further distributions. Construction runs Neu, which resets the ID counter and helper
' objects, then builds the root plus a first distribution. The Param_ properties forward to the
' root. Most queries walk the tree through StartRecursion, which stores the callback in _ObjektFkt
' and refuses a nested walk; results travel back through per-walk fields such as FehlerListe, the
' _Selected counters, SuchObjekt and Anzahl_gL. GatherRecursion collects matches into a list
' without that guard, and it feeds the lazily built selection cache.
Imports InstromKernel
Public Class clsNetz

    ''' <summary>
    ''' Gibt Verteilerplan Information zurück, das auf Ansicht aufgehängt ist.
    ''' </summary>
    Public Delegate Function VerteilerplanInfoDelegate(ByVal verteilerplanID As Integer) As VerteilerplanInfo
    ''' <summary>
    ''' Redraw hook for callers to assign; nothing in this class invokes it.
    ''' </summary>
    Public Delegate Sub NetzNeuzeichnenSub()

    Public NetzNeuzeichnen As NetzNeuzeichnenSub
    ' Delegate for Object
    Public Delegate Function ObjektFkt(ByVal Objekt As clsObjekt, ByVal Level As Short, ByVal param As Object, ByRef abbrechen As Boolean) As Boolean

    ''' <summary>
    ''' Holds the last value set through ButtonStatus; the setter compares against it to skip
    ''' repeated assignments.
    ''' </summary>
    Private _ButtonStatus As clsDef.enmButtonStatus

    Public NetzBefehle As clsNetzBefehle
    Public NetzZeichnen As clsNetzZeichnen
    ''' <summary>
    ''' Field initializers run before the constructor body, so this instance exists when Neu calls
    ''' Reset, and Reset can clear it.
    ''' </summary>
    Public Druckbereiche As New Druckbereiche(Me)

    Private oRoot As clsNetzeinspeisung
    ''' <summary>
    ''' Callback of the walk that is running now; it is non-Nothing only between the start and end
    ''' of StartRecursion, and that is how a second, nested walk is detected.
    ''' </summary>
    Private _ObjektFkt As ObjektFkt = Nothing
    ''' <summary>
    ''' Next free object ID; CreateObjekt hands it out and raises it past any ID it assigns.
    ''' </summary>
    Private _NextID As Integer
    Private _isGewerbebau As Boolean = False
    Private _editorModus As EditorModus = Nothing
    ''' <summary>
    ''' Selection lists per editor mode, built on first access by UpdateSelectionCache; Nothing
    ''' means not yet built.
    ''' </summary>
    Private _selectionCache As Dictionary(Of EditorModus, List(Of clsObjekt)) = Nothing

    Public Sub New()
        ' Field initializers have already run, so NetzZeichnen and NetzBefehle are created here
        ' for the first time, inside Reset.
        Neu()
    End Sub

    Public Sub Neu()
        ' The order matters: Reset must set _NextID to 1 and recreate the helpers before Create
        ' assigns IDs and connects the first objects.
        Init()
        Reset()
        Create()
    End Sub

    ''' <summary>
    ''' Rebuilds the drawing and command helpers for this network and clears print areas, leaving no
    ''' root; errors are reported and give False.
    ''' </summary>
    Public Function Reset() As Boolean
        Try
            _NextID = 1
            oRoot = Nothing
            NetzZeichnen = New clsNetzZeichnen(Me)
            NetzBefehle = New clsNetzBefehle(Me)
            Druckbereiche.ResetDruckbereiche()
            Return True
        Catch ex As System.Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Private Sub Init()
        _isGewerbebau = False
        _selectionCache = Nothing
        _editorModus = Nothing
    End Sub

    ''' <summary>
    ''' Builds the minimal network of feed-in plus one distribution. Worked IDs: after Reset _NextID
    ''' is 1; the root is given ID 1 directly, the increment makes _NextID 2, and CreateObjekt gives
    ''' the distribution ID 2 and raises _NextID to 3.
    ''' </summary>
    Public Function Create() As Boolean
        Try
            Dim oRoot_ As New clsNetzeinspeisung(Me)
            oRoot_.ID = 1
            oRoot_.Param_Name = Anwendung.Translate("Netzeinspeisung")
            oRoot = oRoot_

            Dim oVerteilung As clsVerteilung
            _NextID += 1
            oVerteilung = CreateObjekt(clsDef.enmClassID.Verteilung)
            ' The returns below leave oRoot set even when the distribution could not be created or
            ' connected.
            If (oVerteilung Is Nothing) Then Return False
            If Not Connect(oRoot_, oVerteilung) Then Return False
            Return True
        Catch ex As System.Exception
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Like every Param_ property below, this reads and writes the root feed-in object directly, so
    ''' a root must exist; after Reset and before Create oRoot is Nothing.
    ''' </summary>
    Public Property Param_NetzSystem() As String
        Get
            Return (oRoot.Param_NetzSystem)
        End Get
        Set(Value As String)
            oRoot.Param_NetzSystem = Value
        End Set
    End Property

    Public Property Param_EinspeisungTyp() As String
        Get
            Return (oRoot.Param_EinspeisungTyp)
        End Get
        Set(Value As String)
            oRoot.Param_EinspeisungTyp = Value
        End Set
    End Property

    Public Property Param_Un As Double
        Get
            Return (oRoot.Param_Un)
        End Get
        Set(Value As Double)
            oRoot.Param_Un = Value
        End Set
    End Property

    Public ReadOnly Property Param_Un0 As Double
        Get
            Return (oRoot.Param_Un0)
        End Get
    End Property

    Public Property Param_Ub As Double
        Get
            Return (oRoot.Param_Ub)
        End Get
        Set(Value As Double)
            oRoot.Param_Ub = Value
        End Set
    End Property


    Public ReadOnly Property Param_Ub0 As Double
        Get
            Return (oRoot.Param_Ub0)
        End Get
    End Property

    Public Property Param_TT_RA As Double
        Get
            Return (oRoot.Param_TT_RA)
        End Get
        Set(Value As Double)
            oRoot.Param_TT_RA = Value
        End Set
    End Property

    Public Property Param_Netz_SKQ As Double
        Get
            Return (oRoot.Param_Netz_SKQ)
        End Get
        Set(Value As Double)
            oRoot.Param_Netz_SKQ = Value
        End Set
    End Property

    Public Property Param_Netz_IKQ As Double
        Get
            Return (oRoot.Param_Netz_IKQ)
        End Get
        Set(Value As Double)
            oRoot.Param_Netz_IKQ = Value
        End Set
    End Property


    Public Property Param_Trafo_Ur As Double
        Get
            Return (oRoot.Param_Trafo_Ur)
        End Get
        Set(Value As Double)
            oRoot.Param_Trafo_Ur = Value
        End Set
    End Property


    Public Property Param_Trafo_Sr As Double
        Get
            Return (oRoot.Param_Trafo_Sr)
        End Get
        Set(Value As Double)
            oRoot.Param_Trafo_Sr = Value
        End Set
    End Property

    Public Property Param_Trafo_Uk As Double
        Get
            Return (oRoot.Param_Trafo_Uk)
        End Get
        Set(Value As Double)
            oRoot.Param_Trafo_Uk = Value
        End Set
    End Property

    Public Property Param_Trafo_Pk As Double
        Get
            Return (oRoot.Param_Trafo_Pk)
        End Get
        Set(Value As Double)
            oRoot.Param_Trafo_Pk = Value
        End Set
    End Property

    Public Property Param_Trafo_Anzahl As Integer
        Get
            Return (oRoot.Param_Trafo_Anzahl)
        End Get
        Set(Value As Integer)
            oRoot.Param_Trafo_Anzahl = Value
        End Set
    End Property

    Public Property Param_U_zul As Double

        Get
            ' Outside the commercial-building mode the getter always yields 3 and ignores the
            ' stored root value, while the setter still writes to the root.
            If Not Me.IstGewerbebau Then
                Return (3)
            Else
                Return (oRoot.Param_U_zul)
            End If
        End Get
        Set(Value As Double)
            oRoot.Param_U_zul = Value
        End Set
    End Property

    Public Property Param_Netz_RX As Double
        Get
            Return (oRoot.Param_Netz_RX)
        End Get
        Set(Value As Double)
            oRoot.Param_Netz_RX = Value
        End Set
    End Property

    Public ReadOnly Property AnlagenID As Integer
        Get
            ' The ID comes from the project singleton's installation, not from anything stored in
            ' this network.
            Return Anlage.AnlagenID
        End Get
    End Property

    Public ReadOnly Property Anlage As clsAnlage
        Get
            Return clsProjekt.GetInstance.Anlage
        End Get
    End Property

    <Obsolete("XY, 2012-04-04: Bitte durch AnlagenID ersetzen.")>
    Public ReadOnly Property NetzID As Integer
        Get
            Return Anlage.AnlagenID
        End Get
    End Property

    Public Property NextID As Integer
        Get
            Return (_NextID)
        End Get
        Set(value As Integer)
            Me._NextID = value
        End Set
    End Property

    Public Property ObjectRoot() As clsObjekt
        Get
            ' The setter stores whatever object it is given as the root; the Param_ properties and
            ' the walks then start from it.
            Return (oRoot)
        End Get
        Set(ByVal Value As clsObjekt)
            oRoot = Value
        End Set
    End Property

    Public ReadOnly Property VerteilungOut As clsVerteilung
        Get
            Dim oVerteilung As clsVerteilung = Nothing
            ' The root's output terminal 1 is treated as the main distribution; the result is
            ' Nothing when nothing is connected there.
            oRoot.Get_ConnectionOUT(oVerteilung, 1)
            Return (oVerteilung)
        End Get
    End Property

    Public Property ButtonStatus As clsDef.enmButtonStatus
        Get
            Return (_ButtonStatus)
        End Get
        Set(Value As clsDef.enmButtonStatus)
            ' Assigning the current value does nothing. Switching to NetzAuswahl first resets the
            ' status of every reachable object and asks for a redraw, then stores the new value.
            If Value <> _ButtonStatus Then
                Select Case Value
                    Case clsDef.enmButtonStatus.NetzAuswahl
                        ResetStatusAll()
                        NetzBefehle.EventNetzNeuzeichnen()
                End Select
                _ButtonStatus = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Walk callback that resets each visited object's status and always continues.
    ''' </summary>
    Private Function ResetStatusObjekt(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        Objekt.ResetStatus()
        Return (True)
    End Function

    Private Sub ResetStatusAll()
        StartRecursion(oRoot, New ObjektFkt(AddressOf ResetStatusObjekt), 0)
    End Sub

    Public Property IstGewerbebau() As Boolean
        Get
            Return (_isGewerbebau)
        End Get
        Set(Value As Boolean)
            ' The flag can always be cleared, but it can only be set to True when
            ' Anwendung.KannGewerbebau allows it; otherwise the assignment is ignored and no error
            ' is raised.
            If Value <> _isGewerbebau Then
                If (Anwendung.KannGewerbebau OrElse (Not Value)) Then _isGewerbebau = Value
            End If
        End Set
    End Property

    Public Property EditorModus() As EditorModus
        Get
            Return (_editorModus)
        End Get
        Set(Value As EditorModus)
            ' Only stores the mode; it does not rebuild the selection cache.
            If (Value <> Me._editorModus) Then
                Me._editorModus = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Property hilft dabei zu bestimmen, ob der aktuelle Editor Modus (z.B EditorModus.* ) irgendetwas ausgewählt/makiert hat.
    ''' Es wird ein Aufruf infolge des Property Objektes (HasObjectSelection(EditorModus.*)) durchgeführt, um den Status zu ermitteln.
    ''' </summary>
    ''' <value>Parameters sind vom Enum Typ: InstromKernel.EditorModus </value>
    ''' <returns> False = nichts ausgewählt, True = ansonsten</returns>
    Default Public ReadOnly Property HasObjectSelection(ByVal modus As EditorModus) As Boolean
        Get
            'update selection cache for invalid one
            If (Me._selectionCache Is Nothing) Then
                Me.UpdateSelectionCache()
            End If
            ' The cache holds only Verteiler, Drucken and Bearbeiten; any other mode throws
            ' KeyNotFoundException. Once built, it is not refreshed by selection changes or by the
            ' EditorModus setter. UpdateSelectionCache must be called, and only Neu clears it.
            Return (Me._selectionCache.Item(modus).Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached list itself, so later changes are not reflected until
    ''' UpdateSelectionCache runs, and the same mode limits as HasObjectSelection apply.
    ''' </summary>
    Public ReadOnly Property SelectedObjects(ByVal modus As EditorModus) As IList(Of clsObjekt)
        Get
            'update selection cache for invalid one
            If (Me._selectionCache Is Nothing) Then
                Me.UpdateSelectionCache()
            End If
            Return (Me._selectionCache(modus))
        End Get
    End Property

    ''' <summary>
    ''' True when the main distribution is missing or none of its output terminals has a connection;
    ''' the loop returns False at the first connected terminal.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Dim oVerteilung As clsVerteilung = VerteilungOut
            If oVerteilung IsNot Nothing Then
                Dim oObjekt As clsObjekt = Nothing
                For i As Integer = 1 To oVerteilung.Anzahl_Out
                    If oVerteilung.Get_ConnectionOUT(oObjekt, CShort(i)) Then Return (False)
                Next
            End If
            Return (True)
        End Get
    End Property

    ''' <summary>
    ''' Factory for network objects: unknown class IDs give Nothing. A positive InitID is used as
    ''' given (for example when loading), otherwise the next free ID is used. Without a name the
    ''' class's display name is used.
    ''' </summary>
    Public Function CreateObjekt(ClassID As clsDef.enmClassID, Optional Objektname As String = "", Optional InitID As Integer = -1) As clsObjekt
        Try
            Dim oNeues As clsObjekt
            Select Case ClassID
                Case clsDef.enmClassID.Verteilung
                    oNeues = New clsVerteilung(Me)
                Case clsDef.enmClassID.Zweig
                    oNeues = New clsZweig(Me)
                Case clsDef.enmClassID.Leitung
                    oNeues = New clsLeitung(Me)
                Case clsDef.enmClassID.Verbraucher
                    oNeues = New clsVerbraucher(Me)
                Case clsDef.enmClassID.Zaehler
                    oNeues = New clsZaehler(Me)
                Case clsDef.enmClassID.Motorschutz
                    oNeues = New clsMotorschutz(Me, clsDef.enmClassID.Motorschutz)

                Case clsDef.enmClassID.Netzeinspeisung
                    oNeues = New clsNetzeinspeisung(Me)
                Case clsDef.enmClassID.Sicherung_F
                    oNeues = New clsSicherung(Me, clsDef.enmClassID.Sicherung_F)
                Case clsDef.enmClassID.Sicherung_FLT
                    oNeues = New clsSicherung(Me, clsDef.enmClassID.Sicherung_FLT)
                Case clsDef.enmClassID.Sicherung_LS
                    oNeues = New clsSicherung(Me, clsDef.enmClassID.Sicherung_LS)
                Case clsDef.enmClassID.Sicherung_HAK
                    oNeues = New clsSicherung(Me, clsDef.enmClassID.Sicherung_HAK)
                Case clsDef.enmClassID.Sicherung_FI
                    oNeues = New clsSicherung(Me, clsDef.enmClassID.Sicherung_FI)
                Case clsDef.enmClassID.Sicherung_SHLS
                    oNeues = New clsSicherung(Me, clsDef.enmClassID.Sicherung_SHLS)
                Case clsDef.enmClassID.Sicherung_LSFI
                    oNeues = New clsSicherung(Me, clsDef.enmClassID.Sicherung_LSFI)
                Case clsDef.enmClassID.Leistungsschalter
                    oNeues = New clsLeistungsschalter(Me)
                Case clsDef.enmClassID.Schalter_Normal
                    oNeues = New clsSchalter(Me, clsDef.enmClassID.Schalter_Normal)
                Case clsDef.enmClassID.Klemme
                    oNeues = New clsKlemme(Me)
                Case clsDef.enmClassID.Verlaengerung
                    oNeues = New clsVerlaengerung(Me)
                Case clsDef.enmClassID.Kommentar
                    oNeues = New clsKommentar(Me)
                Case clsDef.enmClassID.Baustromverteiler
                    oNeues = New clsBaustromverteiler(Me)
                Case Else
                    Return (Nothing)
            End Select
            ' InitID of 0 or below means "assign automatically".
            If InitID > 0 Then
                oNeues.ID = InitID
            Else
                oNeues.ID = _NextID
            End If
            oNeues.Param_Name = CStr(IIf(Len(Objektname) > 0, Objektname, clsETNetz.ClassBezeichnung(ClassID)))
            oNeues.RefreshStatus()
            ' Keeps _NextID above every ID in use. Example: _NextID=5 and InitID=9 gives ID 9 and
            ' _NextID 10; InitID=3 keeps _NextID at 5.
            If (oNeues.ID >= _NextID) Then
                _NextID = oNeues.ID + 1
            End If
            Return (oNeues)
        Catch ex As System.Exception
            SyviNor.AppError.Message(ex, False)
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Links an output side to an input side at terminal VonKlemme. The input side is linked first;
    ''' if the output side then refuses, the input link is undone so that no one-sided connection
    ''' remains.
    ''' </summary>
    Public Function Connect(iOUT As clsObjekt.IConnectOUT, iIN As clsObjekt.IConnectIN, Optional VonKlemme As Short = 1) As Boolean
        Try
            If Not iIN.ConnectIN(iOUT) Then Return (False)
            ' Terminal numbers start at 1, so 0 or a negative value is treated as terminal 1.
            If VonKlemme < 1 Then VonKlemme = 1
            If iOUT.ConnectOUT(iIN, VonKlemme) Then Return (True)
            Call iIN.DisconnectIN(iOUT)
            Return (False)
        Catch ex As System.Exception
            SyviNor.AppError.Message(ex, False)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the upstream object through the input side, then removes the link on both sides;
    ''' returns False when nothing is connected or the input side refuses.
    ''' </summary>
    Public Function Disconnect(IN_Objekt As clsObjekt.IConnectIN) As Boolean
        Try
            Dim OUT_Objekt As clsObjekt.IConnectOUT = Nothing
            If Not IN_Objekt.Get_ConnectionIN(OUT_Objekt) Then Return (False)
            If IN_Objekt.DisconnectIN(OUT_Objekt) Then Return (OUT_Objekt.DisconnectOUT(IN_Objekt))
            Return (False)
        Catch ex As System.Exception
            SyviNor.AppError.Message(ex, False)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Walk callback that widens the IntSize passed in param to cover this object in grid cells.
    ''' The minimum uses the position of slot 1; distributions use their last output slot for the
    ''' maximum, and consumers get three extra columns when consumer power is shown.
    ''' </summary>
    Private Function RasterSizeObjekt(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        Dim RasterSize As IntSize = param
        Dim X As Integer
        Dim Y As Integer
        Objekt.Get_Position(X, Y, 1)
        ' CInt rounds half to even, so with an element width of 100 an X of 250 gives 2.5, which
        ' becomes cell 2, and 350 becomes cell 4.
        Dim X_Raster As Integer = CInt(X / Anwendung.ElementBreite100)
        Dim Y_Raster As Integer = CInt(Y / Anwendung.ElementBreite100)
        If X_Raster < RasterSize.XMin Then RasterSize.XMin = X_Raster
        If Y_Raster < RasterSize.YMin Then RasterSize.YMin = Y_Raster
        If TypeOf (Objekt) Is clsVerteilung Then
            Objekt.Get_Position(X, Y, CType(Objekt, clsVerteilung).Out_Objekte.Count)
            X_Raster = CInt(X / Anwendung.ElementBreite100)
            Y_Raster = CInt(Y / Anwendung.ElementBreite100)
        ElseIf TypeOf (Objekt) Is clsVerbraucher AndAlso Anwendung.Programm.VerbraucherLeistung Then
            X_Raster = X_Raster + 3
        End If
        If X_Raster > RasterSize.XMax Then RasterSize.XMax = X_Raster
        If Y_Raster > RasterSize.YMax Then RasterSize.YMax = Y_Raster
        Return (True)
    End Function

    ''' <summary>
    ''' Bounds start at the extreme opposite values so the first visited object sets all four; if no
    ''' object is visited they stay at Int32.MaxValue and MinValue.
    ''' </summary>
    Public Function getRasterSize() As IntSize
        Dim RasterSize As New IntSize
        RasterSize.XMin = Int32.MaxValue
        RasterSize.YMin = Int32.MaxValue
        RasterSize.XMax = Int32.MinValue
        RasterSize.YMax = Int32.MinValue
        StartRecursion(ObjectRoot, New ObjektFkt(AddressOf RasterSizeObjekt), 0, RasterSize)
        Return RasterSize
    End Function

    ''' <summary>
    ''' Walk callback for CheckModell: for each object it checks that both ends of its links agree,
    ''' for example that the upstream distribution's output at the recorded terminal points back to
    ''' this object, and it adds readable messages to FehlerListe. Returning False after an
    ''' exception keeps the walk from descending below this object.
    ''' </summary>
    Private Function CheckModellObjekt(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        Dim KlemmeIn As Int16
        Try
            Dim oVerteilungOut As clsVerteilung = Nothing
            Dim oVerteilungIn As clsVerteilung = Nothing
            Dim oVerbindung As clsObjekt = Nothing
            Select Case Objekt.ClassID
                Case clsDef.enmClassID.Zweig
                    Dim Zweig As clsZweig = CType(Objekt, clsZweig)
                    Dim i As Int16
                    ' Positions are reported 1-based in the message; an empty list gives a 0 to -1
                    ' loop that does not run.
                    For i = 0 To CType(Zweig.Objekte_ohne_Leitung.Count - 1, Int16)
                        If Zweig.Objekte_ohne_Leitung(i) Is Nothing Then FehlerListe.Add("Zweig mit der ID=" & Zweig.ID & " besitzt ein undefiniertes Objekte an der Position " & (i + 1))
                    Next i
                    Zweig = Nothing

                    'Eingang
                    If Objekt IsNot _StartObjekt Then
                        If CType(Objekt, clsZweig).Get_ConnectionIN(oVerteilungIn) Then
                            CType(Objekt, clsZweig).Get_KlemmeIN(KlemmeIn)
                            oVerteilungIn.Get_ConnectionOUT(oVerbindung, KlemmeIn)
                            If oVerbindung IsNot Nothing Then
                                ' A mismatch means the distribution's slot holds another object;
                                ' message example: objects 5, 2, 7 give "5 mit 2; 2 mit 7".
                                If Not (oVerbindung Is Objekt) Then FehlerListe.Add("Zweig falsch verbunden (" & VerbindungsKette(Objekt.ID, oVerteilungIn.ID, oVerbindung.ID) & ")")
                            End If
                        Else
                            FehlerListe.Add("Zweig ohne Eingang (ID=" & Objekt.ID & ")")
                        End If
                    End If

                    'Ausgang
                    If CType(Objekt, clsZweig).Get_ConnectionOUT(oVerteilungOut, 1) Then
                        oVerteilungOut.Get_ConnectionIN(oVerbindung)
                        If oVerbindung IsNot Nothing Then
                            If Not (oVerbindung Is Objekt) Then FehlerListe.Add("Zweig falsch verbunden (" & VerbindungsKette(Objekt.ID, oVerteilungOut.ID, oVerbindung.ID) & ")")
                        End If
                    Else
                        FehlerListe.Add("Zweig ohne Ausgang (ID=" & Objekt.ID & ")")
                    End If
                Case clsDef.enmClassID.Verteilung

                    ' Only distributions other than the start object must have an upstream link;
                    ' the upstream side is not checked against its slot here.
                    If Objekt IsNot _StartObjekt Then 'Wenn StartObjekt nicht Verteilungs-Objekt resp. Wurzel
                        If Not CType(Objekt, clsVerteilung).Get_ConnectionIN(oVerbindung) Then
                            FehlerListe.Add("Verteilung ohne IN-Anschluss (" & Objekt.ID & ")")
                        End If
                    End If
                Case clsDef.enmClassID.Verbraucher

                    If Objekt IsNot _StartObjekt Then 'Wenn StartObjekt nicht Verbraucher-Objekt
                        If CType(Objekt, clsObjekt.IConnectIN).Get_ConnectionIN(oVerteilungIn) Then
                            CType(Objekt, clsObjekt.IConnectIN).Get_KlemmeIN(KlemmeIn)
                            oVerteilungIn.Get_ConnectionOUT(oVerbindung, KlemmeIn)
                            If oVerbindung IsNot Nothing Then
                                If Not (oVerbindung Is Objekt) Then FehlerListe.Add("Verbraucher falsch verbunden (" & VerbindungsKette(Objekt.ID, oVerteilungIn.ID, oVerbindung.ID) & ")")
                            End If
                        Else
                            FehlerListe.Add("Verbraucher ohne Verbindung (ID=" & Objekt.ID & ")")
                        End If
                    End If

                Case clsDef.enmClassID.Netzeinspeisung
                    If CType(Objekt, clsNetzeinspeisung).Get_ConnectionOUT(oVerteilungOut, 1) Then
                        oVerteilungOut.Get_ConnectionIN(oVerbindung)
                        If oVerbindung IsNot Nothing Then
                            If Not (oVerbindung Is Objekt) Then FehlerListe.Add("Netzeinspeisung falsch verbunden (" & VerbindungsKette(Objekt.ID, oVerteilungOut.ID, oVerbindung.ID) & ")")
                        End If
                    Else
                        FehlerListe.Add("Netzeinspeisung ohne Verbindung (ID=" & Objekt.ID & ")")
                    End If

                Case Else
                    ' Every other object type must sit inside a branch, and that branch must
                    ' report a non-zero position for it.
                    If Objekt.Zweig Is Nothing Then
                        FehlerListe.Add("Objekt ohne Zweig (ID=" & Objekt.ID & ")")
                    ElseIf Objekt.Zweig.BezugsPosition(Objekt) = 0 Then
                        FehlerListe.Add("Objekt mit falscher Zweigzugehörigkeit (Objekt=" & Objekt.ID & ", Zweig=" & Objekt.Zweig.ID & ")")
                    End If
            End Select
            Return (True)
        Catch ex As System.Exception
            SyviNor.AppError.Message(ex, False)
            Return (False)
        End Try
    End Function

    Private Function VerbindungsKette(Id1 As Integer, Id2 As Integer, Id3 As Integer) As String
        Return (Id1 & " mit " & Id2 & "; " & Id2 & " mit " & Id3)
    End Function

    ''' <summary>
    ''' Filled by CheckModellObjekt during one CheckModell call; a new list replaces it each call.
    ''' </summary>
    Private FehlerListe As List(Of String)
    ''' <summary>
    ''' Start of the current check, shared with CheckModellObjekt so that the start object's input
    ''' side is exempt.
    ''' </summary>
    Private _StartObjekt As clsObjekt
    ''' <summary>
    ''' Checks the whole network, or only the part below StartObjekt, and writes any messages to the
    ''' log through NetzBefehle; True means no messages were collected.
    ''' </summary>
    Public Function CheckModell(Optional StartObjekt As clsObjekt = Nothing) As Boolean
        FehlerListe = New List(Of String)
        If StartObjekt Is Nothing Then
            _StartObjekt = oRoot
        Else
            _StartObjekt = StartObjekt
        End If
        StartRecursion(_StartObjekt, New ObjektFkt(AddressOf CheckModellObjekt), 0)
        ' A non-zero count converts to True here, so any collected message leads to logging and
        ' False.
        If FehlerListe.Count Then
            NetzBefehle.WriteLogFile.Execute(FehlerListe)
            Return (False)
        Else
            Return (True)
        End If
    End Function

    ''' <summary>
    ''' Runs ObjektFunktion over the tree through the shared _ObjektFkt field; a nested call throws.
    ''' With Klemme &gt; 0 on a distribution, only that distribution (level 0) and the subtree on
    ''' that one output (level 1) are visited. Returns False when the callback stopped the walk with
    ''' abbrechen.
    ''' </summary>
    Public Function StartRecursion(StartObjekt As clsObjekt, ObjektFunktion As ObjektFkt, Optional Klemme As Short = 0, Optional ByRef param As Object = Nothing) As Boolean
        If _ObjektFkt IsNot Nothing Then Throw New Exception("Es läuft bereits eine Rekursion")
        Dim abbrechen As Boolean = False
        _ObjektFkt = ObjektFunktion
        If Klemme > 0 AndAlso TypeOf StartObjekt Is clsVerteilung Then
            If (_ObjektFkt(StartObjekt, 0, param, abbrechen) And Not abbrechen) Then
                Dim Objekt1 As clsObjekt = Nothing
                If CType(StartObjekt, clsVerteilung).Get_ConnectionOUT(Objekt1, Klemme) Then
                    ObjektRecursion(Objekt1, 1, param, abbrechen)
                End If
            End If
        Else
            ObjektRecursion(StartObjekt, 0, param, abbrechen)
        End If
        ' Clearing the field makes the next walk possible.
        _ObjektFkt = Nothing
        Return Not abbrechen
    End Function

    ''' <summary>
    ''' Depth-first visit: the object itself first, then its elements or outputs. Feed-in and
    ''' branches follow output 1 at the same level, branch elements get the branch's level and are
    ''' not descended into, consumers end a path, and only distribution outputs add one level.
    ''' </summary>
    Private Function ObjektRecursion(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        Try
            Dim OUT_Objekt As clsObjekt = Nothing
            If Not (Objekt Is Nothing) Then
                ' A False from the callback only prunes this object's subtree; abbrechen ends the
                ' whole walk.
                If Not _ObjektFkt(Objekt, Level, param, abbrechen) Then Return (False)
                If abbrechen Then Return (False)
            Else
                Return (True)
            End If
            Select Case Objekt.ClassID
                Case clsDef.enmClassID.Netzeinspeisung
                    If CType(Objekt, clsObjekt.IConnectOUT).Get_ConnectionOUT(OUT_Objekt, 1) Then
                        Return (ObjektRecursion(OUT_Objekt, Level, param, abbrechen))
                    End If
                Case clsDef.enmClassID.Zweig
                    Dim iAnzObjekte As Int16 = CType(Objekt, clsZweig).AnzahlObjekte
                    Dim i As Int16
                    For i = 1 To iAnzObjekte
                        Dim Objekt1 As clsObjekt = CType(Objekt, clsZweig)(i)
                        If Not Objekt1 Is Nothing Then
                            If Not _ObjektFkt(Objekt1, Level, param, abbrechen) Then Return (False)
                        End If
                        ' A False from one element ends the branch, so later elements and its
                        ' output are skipped.
                        If abbrechen Then Return (False)
                    Next
                    If CType(Objekt, clsObjekt.IConnectOUT).Get_ConnectionOUT(OUT_Objekt, 1) Then
                        Return (ObjektRecursion(OUT_Objekt, Level, param, abbrechen))
                    End If
                Case clsDef.enmClassID.Verbraucher
                    'Verbraucher werden nicht weiter verfolgt
                    Return (True)
                Case clsDef.enmClassID.Verteilung
                    Dim iAnzOut As Short = CType(Objekt, clsVerteilung).Anzahl_Out
                    Dim i As Int16
                    For i = 1 To iAnzOut
                        If Not CType(Objekt, clsVerteilung).Get_ConnectionOUT(OUT_Objekt, i) Then Continue For
                        ' The child's return value is ignored so that a pruned subtree does not
                        ' stop the other outputs; only abbrechen stops here.
                        ObjektRecursion(OUT_Objekt, CType(Level + 1, Int16), param, abbrechen)
                        If abbrechen Then Return (False)
                    Next
                Case clsDef.enmClassID.Leitung
            End Select
            Return (True)
        Catch ex As System.Exception
            SyviNor.AppError.Message(ex, False)
            ' An exception stops the whole walk, not just this subtree.
            abbrechen = True
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Collects, in depth-first order, every object for which predicateFn returns True. Unlike
    ''' StartRecursion it does not use _ObjektFkt, so it can run during another walk; it ignores
    ''' abbrechen and never prunes. Branch elements are recursed into as well, and levels grow only
    ''' below distributions.
    ''' </summary>
    Public Function GatherRecursion(root As clsObjekt, predicateFn As ObjektFkt, Optional level As Short = 0, Optional param As Object = Nothing) As List(Of clsObjekt)
        Dim result As New List(Of clsObjekt)
        Dim connectedObj As clsObjekt = Nothing
        Dim abbrechen As Boolean = False
        If root Is Nothing Then Return result
        If predicateFn(root, level, param, abbrechen) Then
            result.Add(root)
        End If
        Select Case root.ClassID
            Case clsDef.enmClassID.Netzeinspeisung
                If CType(root, clsObjekt.IConnectOUT).Get_ConnectionOUT(connectedObj, 1) Then
                    result.AddRange(GatherRecursion(connectedObj, predicateFn, level, param))
                End If
            Case clsDef.enmClassID.Zweig
                Dim zweig As clsZweig = CType(root, clsZweig)
                For i As Int16 = 1 To zweig.AnzahlObjekte
                    If zweig(i) IsNot Nothing Then
                        result.AddRange(GatherRecursion(zweig(i), predicateFn, level, param))
                    End If
                Next
                If CType(zweig, clsObjekt.IConnectOUT).Get_ConnectionOUT(connectedObj, 1) Then
                    result.AddRange(GatherRecursion(connectedObj, predicateFn, level, param))
                End If
            Case clsDef.enmClassID.Verteilung
                Dim verteilung = CType(root, clsVerteilung)
                For i As Int16 = 1 To verteilung.Anzahl_Out
                    If verteilung.Get_ConnectionOUT(connectedObj, i) Then
                        result.AddRange(GatherRecursion(connectedObj, predicateFn, level + 1, param))
                    End If
                Next
            Case clsDef.enmClassID.Verbraucher
            Case clsDef.enmClassID.Leitung
                'do nothing
        End Select
        Return result

    End Function

    ''' <summary>
    ''' Marks every reachable object as not checked and clears its error flags; the feed-in root is
    ''' set to ok instead.
    ''' </summary>
    Public Sub SetStatusKeinePruefung()
        StartRecursion(ObjectRoot, New ObjektFkt(AddressOf StatusSetzen_keine_Pruefung), 0)
    End Sub

    Private Function StatusSetzen_keine_Pruefung(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        If TypeOf (Objekt) Is clsNetzeinspeisung Then
            Objekt.Status = clsDef.enmObjektStatus.ok
        Else
            Objekt.Status = clsDef.enmObjektStatus.Keine_Pruefung
        End If
        Objekt.FehlerStatus = clsDef.FlagFehlerStatus.kein
        Return (True)
    End Function

    ''' <summary>
    ''' Counters filled by CountElements during one CountSelectedObjects walk and copied to its
    ''' ByRef outputs.
    ''' </summary>
    Private _SelectedGesamt As Integer
    Private _SelectedVerbraucher As Integer
    Private _SelectedLeitungen As Integer
    Private _SelectedZweigElemente As Integer
    Private _SelectedVerteiler As Integer

    ''' <summary>
    ''' Counts elements selected in Verteiler mode, excluding branches themselves. ZweigElemente
    ''' may overlap with the type counters, while Gesamt counts each element once.
    ''' </summary>
    Private Function CountElements(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        If Objekt(InstromKernel.EditorModus.Verteiler) _
         AndAlso Not TypeOf (Objekt) Is clsZweig Then
            _SelectedGesamt += 1
            If TypeOf (Objekt) Is clsLeitung Then _SelectedLeitungen += 1
            If TypeOf (Objekt) Is clsVerbraucher Then _SelectedVerbraucher += 1
            If TypeOf (Objekt) Is clsVerteilung Then _SelectedVerteiler += 1
            If Objekt.IstZweigObjekt Then _SelectedZweigElemente += 1
        End If
        Return (True)
    End Function

    ''' <summary>
    ''' Predicate for GatherRecursion: param carries the editor mode, and the result is the object's
    ''' default indexed property for that mode.
    ''' </summary>
    Private Function IsSelectedPredicate(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        Dim modus = CType(param, EditorModus)
        Return Objekt(modus)
    End Function

    ''' <summary>
    ''' Rebuilds the selection lists for exactly three modes with one full walk each;
    ''' HasObjectSelection and SelectedObjects depend on these keys.
    ''' </summary>
    Public Sub UpdateSelectionCache()
        _selectionCache = New Dictionary(Of EditorModus, List(Of clsObjekt))
        _selectionCache(InstromKernel.EditorModus.Verteiler) = getSelectedObjects(InstromKernel.EditorModus.Verteiler)
        _selectionCache(InstromKernel.EditorModus.Drucken) = getSelectedObjects(InstromKernel.EditorModus.Drucken)
        _selectionCache(InstromKernel.EditorModus.Bearbeiten) = getSelectedObjects(InstromKernel.EditorModus.Bearbeiten)
    End Sub

    Private Function getSelectedObjects(ByVal modus As EditorModus) As List(Of clsObjekt)
        ' AddressOf converts the predicate to ObjektFkt, and the mode is passed in param for
        ' IsSelectedPredicate.
        Return GatherRecursion(ObjectRoot, AddressOf IsSelectedPredicate, 0, modus)
    End Function

    ''' <summary>
    ''' Resets the counters, counts with one walk and hands the results back through the ByRef
    ''' parameters; the return value is False if the walk was stopped.
    ''' </summary>
    Public Function CountSelectedObjects(ByRef Gesamt As Integer, ByRef Verbraucher As Integer, ByRef Leitungen As Integer, ByRef ZweigElemente As Integer, ByRef Verteiler As Integer) As Boolean
        _SelectedGesamt = 0
        _SelectedVerbraucher = 0
        _SelectedLeitungen = 0
        _SelectedZweigElemente = 0
        _SelectedVerteiler = 0
        Dim isOk = StartRecursion(ObjectRoot, New ObjektFkt(AddressOf CountElements), 0)
        Gesamt = _SelectedGesamt
        Verbraucher = _SelectedVerbraucher
        Leitungen = _SelectedLeitungen
        ZweigElemente = _SelectedZweigElemente
        Verteiler = _SelectedVerteiler
        Return isOk
    End Function

    ''' <summary>
    ''' Search key and result shared between GetObjektByID and its callback.
    ''' </summary>
    Private SuchID As Integer
    Private SuchObjekt As clsObjekt
    Private Function SucheObjektByID(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        If Objekt.ID = SuchID Then
            SuchObjekt = Objekt
            ' Setting abbrechen ends the walk at the first match, so later objects with the same
            ' ID are never reached.
            abbrechen = True
            Return (False)
        End If
        Return (True)
    End Function

    ''' <summary>
    ''' Returns the first object with this ID in walk order, or Nothing when none is reachable; the
    ''' walk's False result on a hit is expected and ignored.
    ''' </summary>
    Public Function GetObjektByID(ID As Integer) As clsObjekt
        SuchID = ID
        SuchObjekt = Nothing
        StartRecursion(ObjectRoot, New ObjektFkt(AddressOf SucheObjektByID), 0)
        Return (SuchObjekt)
    End Function

    ''' <summary>
    ''' Counter for AnzahlSicherung_gL, reset before each walk.
    ''' </summary>
    Private Anzahl_gL As Integer = 0

    Private Function CountSicherung_gL(Objekt As clsObjekt, Level As Short, param As Object, ByRef abbrechen As Boolean) As Boolean
        If TypeOf (Objekt) Is clsSicherung _
         AndAlso CType(Objekt, clsSicherung).Param_Charakteristik = "gL" Then
            Anzahl_gL += 1
        End If
        Return (True)
    End Function

    Public Function AnzahlSicherung_gL() As Integer
        Anzahl_gL = 0
        StartRecursion(ObjectRoot, New ObjektFkt(AddressOf CountSicherung_gL), 0)
        Return (Anzahl_gL)
    End Function


    ''' <summary>
    ''' Name and selection flag of a distribution plan, as returned by VerteilerplanInfoProvider.
    ''' </summary>
    Public Class VerteilerplanInfo
        Public Property Name As String
        Public Property IsSelected As Boolean
    End Class


    ''' <summary>
    ''' Caller-supplied function that maps a distribution plan ID to its VerteilerplanInfo; it is
    ''' Nothing until assigned.
    ''' </summary>
    Public Property VerteilerplanInfoProvider() As VerteilerplanInfoDelegate
End Class
