' Models a distribution node with one incoming connection (In_Objekt) and an ordered list of
' outgoing terminals (Out_Objekte). The public methods number terminals from 1, while the list is
' indexed from 0. Connect, disconnect and insert calls add, fill, clear or remove terminals. After
' each change to the list, the cached per-terminal symbol visuals are dropped so that
' GetSymbolVisual and SetSymbolVisual rebuild them. Conductor data for a terminal comes from the
' Verschaltung of the object connected there, or from the incoming branch. GetInfo builds the info
' window from these values and the PruefenVerteilung results, and the SLP region sorts terminals
' by their stored SLP settings and draws them.
Imports System.Windows.Media
Imports Netzeditor.clsDef
Imports System.Windows
Imports Netzeditor.clsObjekt
Imports SyviNor
Imports InstromKernel
Imports WPFControls
Public Class clsVerteilung
    Inherits clsObjekt
    Implements clsObjekt.IConnectIN
    Implements clsObjekt.IConnectOUT
    Implements clsObjekt.IStrom

    ''' <summary>
    ''' Counter shared by all instances. Each ZaehleVerteiler call increments it and stores the new
    ''' value as that instance's KnotenNr, so distributors numbered in one pass get 1, 2, 3 and so
    ''' on.
    ''' </summary>
    Public Shared AnzahlVerteiler As Integer = 0
    Public In_Objekt As clsObjekt
    ''' <summary>
    ''' One entry per outgoing terminal. Because this is a structure, List(Of stcVerteiler) returns
    ''' copies, so every change in this class reads the entry, edits the copy and writes it back to
    ''' the list.
    ''' </summary>
    Public Structure stcVerteiler
        Public Objekt As clsObjekt
        Public y As Integer
        Public Selected As Boolean
        Public SLP_PosNr As Integer
        Public SLP_Richtung As Integer
        Public SLP_KoordinateX As Integer
        Public SLP_IsPlanAbgang As Boolean
        Public TextVisualAbgangsKlemme As TextDrawingVisual
    End Structure
    ''' <summary>
    ''' Terminal list in terminal order: terminal k is stored at index k-1. The constructor puts one
    ''' empty entry in it, and Abgang_Loeschen never removes the last entry, so the list is never
    ''' empty through these methods.
    ''' </summary>
    Public Out_Objekte As New List(Of stcVerteiler)
    ''' <summary>
    ''' Four complex values, indexes 0 to 3, read and written through U and I. An index outside 0..3
    ''' throws.
    ''' </summary>
    Private _U() As Komplex = New Komplex(3) {}
    Private _I() As Komplex = New Komplex(3) {}
    Private _PruefenVerteilung As PruefenVerteilung
    Public TextVisualLabel As TextDrawingVisual
    Public ReadOnly Property Ub0() As Double Implements clsObjekt.IStrom.Ub0
        Get
            Return Netz.Param_Ub0
        End Get
    End Property
    ''' <summary>
    ''' A new distributor starts with one free terminal (no object, y = -1) and no incoming
    ''' connection.
    ''' </summary>
    Public Sub New(ByVal Netz As clsNetz)
        MyBase.New(Netz, enmClassID.Verteilung)
        Dim abg As New stcVerteiler
        abg.Objekt = Nothing
        abg.y = -1
        abg.Selected = False
        Out_Objekte.Add(abg)
        In_Objekt = Nothing
    End Sub
    ''' <summary>
    ''' Permitted time, shown in GetInfo as the "(zul. …s)" suffix after the disconnection time.
    ''' </summary>
    Private _T_zul As Double
    Public Property T_zul() As Double
        Get
            Return _T_zul
        End Get
        Set(ByVal value As Double)
            _T_zul = value
        End Set
    End Property
    ''' <summary>
    ''' When the name is blank and the node has been numbered, the name is the number with a '#' in
    ''' front, e.g. KnotenNr 3 gives "#3". An unnumbered node (KnotenNr 0) returns the blank
    ''' Param_Name.
    ''' </summary>
    Public ReadOnly Property Bezeichnung() As String
        Get
            If String.IsNullOrEmpty(Trim(Me.Param_Name)) AndAlso KnotenNr > 0 Then
                Return "#" & KnotenNr
            Else
                Return Param_Name
            End If
        End Get
    End Property
    ''' <summary>
    ''' Created on first access and then reused for the lifetime of this distributor.
    ''' </summary>
    Public ReadOnly Property PruefenVerteilung() As PruefenVerteilung
        Get
            If _PruefenVerteilung Is Nothing Then
                _PruefenVerteilung = New PruefenVerteilung(Me)
            End If
            Return _PruefenVerteilung
        End Get
    End Property
    ''' <summary>
    ''' A change of status clears the error flags. The visual is rebuilt only when the status moves
    ''' into or out of Fehler; other changes leave the cached drawing in place.
    ''' </summary>
    Public Overrides Property Status() As enmObjektStatus
        Get
            Return _Status
        End Get
        Set(ByVal value As enmObjektStatus)
            If _Status <> value Then
                Me._FehlerStatus = FlagFehlerStatus.kein
                If _Status = enmObjektStatus.Fehler OrElse value = enmObjektStatus.Fehler Then
                    ResetVisual() 'muss neu dargestellt werden, weil sichsonst die Schriftfarbe nicht ändert
                End If
                _Status = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Uses the node's own name if it is not blank. Otherwise it uses the name of the incoming
    ''' object, but only if that object is a clsZweig. If that is empty too, it uses the translated
    ''' "Unbenannt" in parentheses.
    ''' </summary>
    Public ReadOnly Property ListenName() As String
        Get
            Dim _listenname As String
            _listenname = Param_Name
            If String.IsNullOrEmpty(Trim(_listenname)) Then
                If Not In_Objekt Is Nothing Then
                    If TypeOf In_Objekt Is clsZweig Then
                        _listenname = In_Objekt.Param_Name
                    End If
                End If
                If String.IsNullOrEmpty(_listenname) Then _listenname = "(" & Anwendung.Translate("Unbenannt") & ")"
            End If
            Return _listenname
        End Get
    End Property
    ''' <summary>
    ''' True only when an incoming object exists and it is a clsNetzeinspeisung.
    ''' </summary>
    Public ReadOnly Property IstNetzeinspeisung() As Boolean
        Get
            Dim einsp As clsObjekt = Nothing
            If Me.Get_ConnectionIN(einsp) Then
                Return TypeOf einsp Is clsNetzeinspeisung
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Rebuilds this distributor's connections from oSrc, using dictObjektZuordnung to map each
    ''' source object to its counterpart. It returns False as soon as a connected source object has
    ''' no mapping. Entries written before that point stay changed. Only y and the mapped object are
    ''' copied, Selected is cleared and the SLP fields keep their default values. Surplus terminals
    ''' of this distributor beyond oSrc's count stay as they are.
    ''' </summary>
    Public Function CopyConnect(ByVal oSrc As clsVerteilung, ByVal dictObjektZuordnung As Dictionary(Of clsObjekt, clsObjekt), Optional ConnectIn As Boolean = True) As Boolean
        Try

            Dim abg_new As stcVerteiler = Nothing
            ' With ConnectIn = False, or when oSrc has no input, In_Objekt is left untouched.
            If ConnectIn AndAlso Not oSrc.In_Objekt Is Nothing Then
                If Not dictObjektZuordnung.TryGetValue(oSrc.In_Objekt, Me.In_Objekt) Then
                    Return False
                End If
            End If
            For i As Int16 = 0 To oSrc.Out_Objekte.Count - 1
                Dim abg_src As stcVerteiler = oSrc.Out_Objekte(i)
                abg_new.y = abg_src.y
                abg_new.Selected = False
                If Not abg_src.Objekt Is Nothing Then
                    If dictObjektZuordnung.TryGetValue(abg_src.Objekt, abg_new.Objekt) Then
                    Else
                        Return False
                    End If
                Else
                    abg_new.Objekt = Nothing
                End If
                abg_src = Nothing
                ' Overwrites existing terminals by position and appends the rest. For example,
                ' copying 3 terminals onto a distributor with 1 terminal overwrites index 0 and
                ' adds indexes 1 and 2.
                If Me.Out_Objekte.Count > i Then
                    Me.Out_Objekte(i) = abg_new
                Else
                    Me.Out_Objekte.Add(abg_new)
                End If
            Next
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Result flag written by the SucheUeberstromSchutzorgan callback during IstEndstromkreis. It
    ''' is an instance field so the callback, which only gets the recursion parameters, can report
    ''' back.
    ''' </summary>
    Dim UeberstromSchutzorgan_gefunden As Boolean
    ''' <summary>
    ''' A distributor is an end circuit when the recursion started at this object meets no object
    ''' whose IstUeberstromSchutzorgan is True. If an exception occurs, the answer is True.
    ''' </summary>
    Public Function IstEndstromkreis() As Boolean
        Try

            ' Reset before each search so that a result from an earlier call cannot leak into this
            ' one.
            UeberstromSchutzorgan_gefunden = False
            Me.Netz.StartRecursion(Me, New clsNetz.ObjektFkt(AddressOf SucheUeberstromSchutzorgan), 0, Nothing)
            Return Not UeberstromSchutzorgan_gefunden
        Catch ex As Exception
            AppError.Message(ex, False)
            Return True
        End Try


    End Function
    ''' <summary>
    ''' Callback for Netz.StartRecursion. On the first overcurrent protection device it sets the
    ''' flag and sets abbrechen to stop the recursion.
    ''' </summary>
    Private Function SucheUeberstromSchutzorgan(ByVal Objekt As clsObjekt, ByVal Level As Short, ByVal param As Object, ByRef abbrechen As Boolean) As Boolean
        If Objekt.IstUeberstromSchutzorgan Then
            UeberstromSchutzorgan_gefunden = True
            abbrechen = True
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Zero until ZaehleVerteiler is called, in which case Bezeichnung falls back to Param_Name.
    ''' </summary>
    Dim KnotenNr As Int32
    Public Sub ZaehleVerteiler()
        AnzahlVerteiler += 1
        KnotenNr = AnzahlVerteiler
    End Sub
    ''' <summary>
    ''' Inserts a free terminal in front of terminal Klemme, or appends it when Klemme is 0,
    ''' negative or larger than the count. Its SLP_PosNr is one more than the highest existing
    ''' position. Example with terminals [a, b, c] and Klemme 2: c is duplicated at the end, the
    ''' loop shifts b to index 2, and index 1 gets the new entry, giving [a, new, b, c].
    ''' </summary>
    Public Sub InsertAbgang(Optional ByVal Klemme As Int16 = -1)
        Dim neu As stcVerteiler
        neu.Objekt = Nothing
        neu.y = -1
        If Me.Out_Objekte.Count > 0 Then
            neu.SLP_PosNr = Out_Objekte.Max(Function(abg) abg.SLP_PosNr) + 1
        End If
        If Klemme <= 0 Or Klemme > Me.Out_Objekte.Count Then
            Me.Out_Objekte.Add(neu)
        Else
            Me.Out_Objekte.Add(Me.Out_Objekte(Me.Out_Objekte.Count - 1))
            For idx As Int16 = Me.Out_Objekte.Count - 2 To Klemme Step -1
                Me.Out_Objekte(idx) = Me.Out_Objekte(idx - 1)
            Next
            Me.Out_Objekte(Klemme - 1) = neu
        End If
        ' The symbol type of each terminal (first, middle, last) depends on the count, so every
        ' cached terminal symbol is dropped.
        Me.ResetVisualAlleKlemmen()
    End Sub
    ''' <summary>
    ''' Removes terminal Klemme. Any failure is reported through AppError, which also happens when
    ''' False comes from a check rather than an exception, so ex may be Nothing there.
    ''' </summary>
    Public Function Abgang_Loeschen(ByVal Klemme As Short, ByVal Pruefen As Boolean) As Boolean
        Dim ex As Exception = Nothing
        If Abgang_Loeschen(Klemme, Pruefen, ex) Then
            Return True
        Else
            AppError.Message(ex, False)
            Return False
        End If
    End Function

    Public Function Abgang_Loeschen(ByVal Klemme As Short) As Boolean
        Dim ex As Exception = Nothing
        If Abgang_Loeschen(Klemme, False, ex) Then
            Return True
        Else
            AppError.Message(ex, False)
            Return False
        End If
    End Function
    ''' <summary>
    ''' Variant without the occupied-terminal check that hands the exception back to the caller
    ''' instead of reporting it.
    ''' </summary>
    Public Function Abgang_Loeschen(ByVal Klemme As Short, ByRef e As System.Exception) As Boolean
        Return Abgang_Loeschen(Klemme, False, e)
    End Function
    ''' <summary>
    ''' Core removal. Terminal numbers outside 1..Count give False. With Pruefen, an occupied
    ''' terminal is refused. The last remaining terminal is never removed: it is reset to an empty
    ''' entry and False is returned, so callers cannot rely on True after clearing the last
    ''' terminal.
    ''' </summary>
    Public Function Abgang_Loeschen(ByVal Klemme As Short, ByVal Pruefen As Boolean, ByRef e As System.Exception) As Boolean

        Try
            If Klemme < 1 Or Klemme > Me.Out_Objekte.Count Then Return False
            If Pruefen Then
                If Not Me.Out_Objekte(Klemme - 1).Objekt Is Nothing Then Return False
            End If
            If Me.Out_Objekte.Count > 1 Then
                Me.Out_Objekte.RemoveAt(Klemme - 1)
                Me.ResetVisualAlleKlemmen()
                Return True
            Else
                Dim AbgangNull As stcVerteiler
                AbgangNull.Objekt = Nothing
                AbgangNull.y = -1
                Me.Out_Objekte(0) = AbgangNull
                Return False
            End If
        Catch ex As Exception
            e = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Frees terminal Klemme but keeps it in the list, unlike Abgang_Loeschen. With Pruefen set,
    ''' only an already free terminal is accepted. The entry is replaced by a new one, so the SLP
    ''' settings of that terminal are reset as well.
    ''' </summary>
    Public Function AbgangEntkoppeln(ByVal Klemme As Short, ByVal Pruefen As Boolean) As Boolean
        Try
            If Klemme < 1 Or Klemme > Me.Out_Objekte.Count Then Return False
            If Pruefen Then
                If Not Me.Out_Objekte(Klemme - 1).Objekt Is Nothing Then Return False
            End If
            Dim AbgangNull As New stcVerteiler
            AbgangNull.Objekt = Nothing
            AbgangNull.y = -1
            Me.Out_Objekte(Klemme - 1) = AbgangNull
            Me.ResetVisualAlleKlemmen()
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The distributor has one x position for all terminals and a y position for each terminal. A
    ''' call with Klemme 0 (the default) or an out-of-range terminal changes nothing, not even x.
    ''' </summary>
    Public Overrides Sub Set_Position(ByVal x As Int32, ByVal y As Int32, Optional ByVal Klemme As Int16 = 0)
        If Klemme > 0 And Klemme <= Me.Out_Objekte.Count Then
            Me.X_pos = x
            Dim abg As stcVerteiler = Me.Out_Objekte(Klemme - 1)
            abg.y = y
            Me.Out_Objekte(Klemme - 1) = abg
        End If
    End Sub
    ''' <summary>
    ''' For terminals outside 1..Count, both coordinates are returned as -1000.
    ''' </summary>
    Public Overrides Sub Get_Position(ByRef x As Int32, ByRef y As Int32, Optional ByVal Klemme As Int16 = 0)
        If Klemme > 0 And Klemme <= Me.Out_Objekte.Count Then
            x = Me.X_pos
            y = Me.Out_Objekte(Klemme - 1).y
        Else
            x = -1000
            y = -1000
        End If
    End Sub
#Region "IParameter"
    ''' <summary>
    ''' Terminal number whose connected Verschaltung supplies the V_ and Z_ parameters. The default
    ''' 0 matches no terminal, so no such parameters exist until it is set.
    ''' </summary>
    Public Overrides Property ParamBezugsposition() As Short
        Get
            Return _ParamBezugsposition
        End Get
        Set(ByVal value As Short)
            _ParamBezugsposition = value
        End Set
    End Property
    Private _ParamBezugsposition As Short
    ''' <summary>
    ''' Nothing when the reference terminal is free, out of range, or connected to an object that
    ''' does not implement IVerschaltung.
    ''' </summary>
    Private ReadOnly Property VerschaltungAnBezugsposition() As clsVerschaltung
        Get
            Dim obj As clsObjekt = Nothing
            If Me.Get_ConnectionOUT(obj, Me._ParamBezugsposition) AndAlso TypeOf obj Is clsObjekt.IVerschaltung Then
                Return DirectCast(obj, clsObjekt.IVerschaltung).Verschaltung
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Lists the distributor's own parameter names, followed by the reference object's parameters
    ''' with the prefix "Z_". No "V_" names are listed, even though Parameter accepts them.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterListe() As List(Of String)
        Get
            Dim liste As New List(Of String)
            For Each keyvalue As KeyValuePair(Of String, String) In Me.Param
                liste.Add(keyvalue.Key)
            Next
            If Not Me.VerschaltungAnBezugsposition Is Nothing Then
                For Each pname As String In Me.VerschaltungAnBezugsposition.Bezugsobjekt.ParameterListe
                    liste.Add("Z_" & pname)
                Next
            End If
            Return liste
        End Get
    End Property
    ''' <summary>
    ''' Own parameters take precedence. Other names are routed by their first two characters: "V_x"
    ''' reads parameter x of the Verschaltung at the reference terminal, and "Z_x" reads x of its
    ''' Bezugsobjekt. Mid(ParamName, 3) strips the prefix, e.g. "Z_Name" becomes "Name". Without a
    ''' Verschaltung, or with an unknown name, the result is an empty string.
    ''' </summary>
    Default Public Overrides Property Parameter(ByVal ParamName As String) As String
        Get
            Dim out As String = Nothing
            If Me.Param.TryGetValue(ParamName, out) Then
                Return out
            Else
                Dim verschaltung As clsVerschaltung = Me.VerschaltungAnBezugsposition
                Select Case Left(ParamName, 2)
                    Case "V_"
                        If Not verschaltung Is Nothing Then Return verschaltung.Parameter(Mid(ParamName, 3)) Else Return ""
                    Case "Z_"
                        If Not verschaltung Is Nothing Then Return verschaltung.Bezugsobjekt.Parameter(Mid(ParamName, 3)) Else Return ""
                    Case Else
                        Return "" 'nicht vorhandene Parameter ignorieren (kann passieren wenn alte Projekte geladen werden)
                End Select
            End If
        End Get
        Set(ByVal value As String)
            If Me.Param.ContainsKey(ParamName) Then
                Me.Param(ParamName) = value
            Else
                Dim verschaltung As clsVerschaltung = Me.VerschaltungAnBezugsposition
                Select Case Left(ParamName, 2)
                    Case "V_"
                        If Not verschaltung Is Nothing Then verschaltung.Parameter(Mid(ParamName, 3)) = value
                        Return
                    Case "Z_"
                        If Not verschaltung Is Nothing Then verschaltung.Bezugsobjekt.Parameter(Mid(ParamName, 3)) = value
                        Return
                    Case Else
                        'für Abwärtskompatibilität: einfach ignorieren (unfein, aber notwendig)
                End Select
            End If
        End Set
    End Property
#End Region
#Region "IConnect"
#Region "IConnectIN"
    ''' <summary>
    ''' Accepts the source only if clsETNetz.IsValidConnection allows its class to feed this class.
    ''' Any previous input is replaced without being disconnected.
    ''' </summary>
    Public Function ConnectIN(ByVal Objekt As clsObjekt) As Boolean _
          Implements clsObjekt.IConnectIN.ConnectIN
        If clsETNetz.IsValidConnection(Objekt.ClassID, Me.ClassID) Then
            Me.In_Objekt = Objekt
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Disconnects only if the given object is the current input, compared by reference.
    ''' </summary>
    Public Function DisconnectIN(ByVal Objekt As clsObjekt) As Boolean _
          Implements clsObjekt.IConnectIN.DisconnectIN
        If Me.In_Objekt Is Objekt Then
            Me.In_Objekt = Nothing
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Get_ConnectionIN(ByRef Objekt As clsObjekt) As Boolean _
          Implements clsObjekt.IConnectIN.Get_ConnectionIN
        Objekt = Me.In_Objekt
        Return (Not Me.In_Objekt Is Nothing)
    End Function
#End Region

#Region "IConnectOUT"
    ''' <summary>
    ''' Connects Objekt to a free terminal. A Nothing object, or one whose class cannot be
    ''' connected, leads to Abgang_Loeschen on that terminal, which removes it (or clears it if it
    ''' is the last one), and the result is False. An occupied terminal or an out-of-range number
    ''' also gives False, but leaves the list unchanged.
    ''' </summary>
    Public Function ConnectOUT(ByVal Objekt As clsObjekt, _
    Optional ByVal Klemme As Short = 1) As Boolean _
          Implements clsObjekt.IConnectOUT.ConnectOUT
        Try
            If Klemme < 1 Or Klemme > Me.Out_Objekte.Count Then Return False
            If Objekt Is Nothing Then
                Me.Abgang_Loeschen(Klemme)
                Return False
            End If
            'Wenn Klemme belegt, dann raus
            If Not Me.Out_Objekte(Klemme - 1).Objekt Is Nothing Then Return False
            If clsETNetz.IsValidConnection(Me.ClassID, Objekt.ClassID) Then
                Dim abg As stcVerteiler = Me.Out_Objekte(Klemme - 1)
                abg.Objekt = Objekt
                Me.Out_Objekte(Klemme - 1) = abg
                Me.ResetVisualAlleKlemmen()

            Else
                Me.Abgang_Loeschen(Klemme)
                Return False
            End If

            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the first terminal holding Objekt is freed. The terminal stays in the list as an empty
    ''' entry.
    ''' </summary>
    Public Function DisconnectOUT(ByVal Objekt As clsObjekt) As Boolean _
          Implements clsObjekt.IConnectOUT.DisconnectOUT
        For i As Int16 = 0 To Me.Out_Objekte.Count - 1
            Dim abg As stcVerteiler = Me.Out_Objekte(i)
            If Not abg.Objekt Is Nothing AndAlso abg.Objekt Is Objekt Then
                Me.AbgangEntkoppeln(i + 1, False)
                Return True
            End If
        Next
        Return False
    End Function

    Public Function Anzahl_Out() As Int16 Implements clsObjekt.IConnectOUT.Anzahl_Out
        Return CShort(Me.Out_Objekte.Count)
    End Function

    ''' <summary>
    ''' Returns True and the object only for an occupied terminal in 1..Count. For a free terminal,
    ''' Objekt is set to Nothing. For an out-of-range number, Objekt is left as the caller passed
    ''' it.
    ''' </summary>
    Public Function Get_ConnectionOUT(ByRef Objekt As clsObjekt, _
    Optional ByVal Klemme As Short = 1) As Boolean _
          Implements clsObjekt.IConnectOUT.Get_ConnectionOUT
        If Klemme < 1 Or Klemme > Me.Out_Objekte.Count Then Return False
        If Not Me.Out_Objekte(Klemme - 1).Objekt Is Nothing Then
            Objekt = Me.Out_Objekte(Klemme - 1).Objekt
        Else
            Objekt = Nothing
        End If
        Return (Not Objekt Is Nothing)
    End Function

    ''' <summary>
    ''' False both for an occupied terminal and for a number outside 1..Count.
    ''' </summary>
    Public Function IstKlemmeFrei(Optional ByVal Klemme As Int16 = 1) As Boolean
        If Klemme < 1 Or Klemme > Me.Out_Objekte.Count Then
            Return False
        Else
            Return (Me.Out_Objekte(Klemme - 1).Objekt Is Nothing)
        End If
    End Function

    ''' <summary>
    ''' The input side has a single terminal, so the number is 1 whenever an input exists and -1
    ''' otherwise.
    ''' </summary>
    Public Function Get_KlemmeIN(ByRef Klemme As Int16) As Boolean Implements clsObjekt.IConnectIN.Get_KlemmeIN
        If Not Me.In_Objekt Is Nothing Then
            Klemme = 1
            Return True
        Else
            Klemme = -1
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the 1-based number of the first terminal holding Objekt, or -1 with False if none
    ''' holds it.
    ''' </summary>
    Public Function KlemmeNachObjekt(ByVal Objekt As clsObjekt, ByRef Klemme As Int16) As Boolean
        Klemme = -1
        For i As Int16 = 0 To Out_Objekte.Count - 1
            Dim abg As stcVerteiler = Me.Out_Objekte(i)
            If (Not abg.Objekt Is Nothing) AndAlso Objekt Is abg.Objekt Then
                Klemme = CShort(i + 1)
                Return True
            End If
        Next
        Return False
    End Function

#End Region
#End Region
#Region "Verbindungsgrößen abfragen"
    ''' <summary>
    ''' PEN setting of the Verschaltung connected at the terminal. For a free terminal, it falls
    ''' back to the incoming clsZweig. If no source exists, or the connected object does not
    ''' implement IVerschaltung and the cast throws, it returns 0.
    ''' </summary>
    Public ReadOnly Property Zweig_PEN(ByVal Klemme As Int16) As Int16
        Get
            Try
                If Klemme < 1 Or Klemme > Me.Out_Objekte.Count Then
                    Return 0

                Else
                    Dim verschalt As clsObjekt.IVerschaltung = CType(Me.Out_Objekte(Klemme - 1).Objekt, clsObjekt.IVerschaltung)
                    If Not verschalt Is Nothing Then
                        Return verschalt.Verschaltung.Param_PEN
                    Else
                        If Not Me.In_Objekt Is Nothing AndAlso TypeOf Me.In_Objekt Is clsZweig Then Return DirectCast(In_Objekt, clsZweig).Verschaltung.Param_PEN
                    End If
                    Return 0
                End If
            Catch ex As Exception
                AppError.Message(ex, False)
                Return 0
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Same lookup order as Zweig_PEN for the conductor flags: the object at the terminal first,
    ''' then the incoming clsZweig. Otherwise Nothing, which is the empty flag set.
    ''' </summary>
    Public ReadOnly Property Zweig_Leiter(ByVal Klemme As Int16) As clsVerschaltung.LeiterFlags
        Get
            Try
                If Klemme < 1 Or Klemme > Me.Out_Objekte.Count Then
                    Return Nothing
                Else
                    Dim verschalt As clsObjekt.IVerschaltung = CType(Me.Out_Objekte(Klemme - 1).Objekt, clsObjekt.IVerschaltung)
                    If Not verschalt Is Nothing Then
                        Return verschalt.Verschaltung.Param_Leiter
                    Else
                        If Not Me.In_Objekt Is Nothing AndAlso TypeOf Me.In_Objekt Is clsZweig Then Return DirectCast(In_Objekt, clsZweig).Verschaltung.Param_Leiter
                    End If
                    Return Nothing
                End If
            Catch ex As Exception
                AppError.Message(ex, False)
                Return Nothing
            End Try
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Verschaltung of the incoming object, or Nothing when there is no input. An input that does
    ''' not implement IVerschaltung throws in the cast, which is reported and gives Nothing.
    ''' </summary>
    Public Function GetVerschaltungEingang() As clsVerschaltung
        Try
            Dim _verschaltung As clsVerschaltung = Nothing
            Dim eingangObj As clsObjekt = Nothing
            If CType(Me, clsObjekt.IConnectIN).Get_ConnectionIN(eingangObj) Then
                _verschaltung = CType(eingangObj, clsObjekt.IVerschaltung).Verschaltung
            End If
            Return _verschaltung
        Catch ex As Exception
            AppError.Message(ex, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Takes a 0-based terminal index, unlike the 1-based terminal numbers elsewhere, and adds 1
    ''' for Get_ConnectionOUT. A free terminal uses the incoming Verschaltung, so empty terminals
    ''' are drawn with the supply's conductors.
    ''' </summary>
    Public Function GetVerschaltungAbgang(ByVal ausgang As Integer) As clsVerschaltung
        Try
            Dim _verschaltung As clsVerschaltung = Nothing
            Dim abgangObj As clsObjekt = Nothing
            If CType(Me, clsObjekt.IConnectOUT).Get_ConnectionOUT(abgangObj, CType(ausgang + 1, Int16)) Then
                _verschaltung = CType(abgangObj, clsObjekt.IVerschaltung).Verschaltung
            Else
                _verschaltung = Me.GetVerschaltungEingang()
            End If

            Return _verschaltung
        Catch ex As Exception
            AppError.Message(ex, False)
            Return Nothing
        End Try
    End Function
#Region "Infofenster"


    ''' <summary>
    ''' Unset entries read as zero, so callers never get Nothing for an index in 0..3.
    ''' </summary>
    Public Property U(ByVal Index As Short) As Komplex Implements clsObjekt.IStrom.U
        Get
            If IsNothing(Me._U(Index)) Then
                Return Komplex.FromKartesisch(0, 0)
            Else
                Return Me._U(Index)
            End If
        End Get
        Set(ByVal value As Komplex)
            Me._U(Index) = value
        End Set
    End Property
    Public Property I(ByVal Index As Short) As Komplex Implements clsObjekt.IStrom.I
        Get
            If IsNothing(Me._I(Index)) Then
                Return Komplex.FromKartesisch(0, 0)
            Else
                Return Me._I(Index)
            End If
        End Get
        Set(ByVal value As Komplex)
            Me._I(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' Real part of (U(Index) - U(0)) times the conjugate of I(Index). Example: a difference of
    ''' 10+0j and a current of 2+1j give 10·2 + 0·1 = 20.
    ''' </summary>
    Public ReadOnly Property P(ByVal Index As Short) As Double Implements clsObjekt.IStrom.P
        Get
            Dim U_verl = U(Index) - U(0)
            Return U_verl.Re * Me.I(Index).Re + U_verl.Im * Me.I(Index).Im ' I-Real * U-Real + I-Imag * U-Imag
        End Get
    End Property
    ''' <summary>
    ''' Imaginary part of the same product. With the example above: 0·2 - 10·1 = -10.
    ''' </summary>
    Public ReadOnly Property Q(ByVal Index As Short) As Double Implements clsObjekt.IStrom.Q
        Get
            Dim U_verl = U(Index) - U(0)
            Return U_verl.Im * I(Index).Re - U_verl.Re * I(Index).Im
        End Get
    End Property


    ''' <summary>
    ''' Chooses the symbol shape of a terminal. With one terminal, terminal 1 is Einziger. Otherwise
    ''' terminal 1 is Erster, negative numbers are nur_Linie, numbers below the count are Mitte, and
    ''' the rest are Letzter. Example with 4 terminals: 1 is Erster, 2 and 3 are Mitte, 4 is
    ''' Letzter.
    ''' </summary>
    Public ReadOnly Property AbgangSymbolTyp(ByVal Klemme As Short) As enmVerteilerTyp
        Get
            Dim AnzahlAbgaenge As Short = Me.Anzahl_Out
            If Klemme = 1 And AnzahlAbgaenge = 1 Then Return clsDef.enmVerteilerTyp.Einziger
            If Klemme = 1 Then Return clsDef.enmVerteilerTyp.Erster
            If Klemme < 0 Then Return clsDef.enmVerteilerTyp.nur_Linie
            If Klemme < AnzahlAbgaenge Then Return clsDef.enmVerteilerTyp.Mitte
            Return clsDef.enmVerteilerTyp.Letzter
        End Get
    End Property

    ''' <summary>
    ''' Full reset: the base visual, all cached terminal symbols including the nur_Linie list, the
    ''' label text, and the text of each terminal's label. Each entry is written back because the
    ''' list holds structure copies.
    ''' </summary>
    Public Overrides Sub ResetVisual()
        MyBase.ResetVisual()
        Me.Visuals_Einziger = Nothing
        Me.Visuals_Erster = Nothing
        Me.Visuals_Letzter = Nothing
        Me.Visuals_Mitte = Nothing
        Me.Visuals_nur_Linie.Clear()
        Me.TextVisualLabel.Reset()
        For i As Short = 0 To Me.Out_Objekte.Count - 1
            Dim abg As stcVerteiler = Me.Out_Objekte(i)
            abg.TextVisualAbgangsKlemme.Reset()
            Me.Out_Objekte(i) = abg
        Next
    End Sub
    ''' <summary>
    ''' Drops only the four per-terminal symbol caches. The nur_Linie list and the text visuals
    ''' stay, since the terminal count affects only the symbol shapes.
    ''' </summary>
    Public Sub ResetVisualAlleKlemmen()
        Me.Visuals_Einziger = Nothing
        Me.Visuals_Erster = Nothing
        Me.Visuals_Letzter = Nothing
        Me.Visuals_Mitte = Nothing
    End Sub
    ''' <summary>
    ''' Drops the cached symbol of one terminal, chosen by the same classification as
    ''' GetSymbolVisual. Middle terminal k is stored at array index k-2, so terminal 2 is at index
    ''' 0.
    ''' </summary>
    Public Sub ResetSymbolVisual(ByVal Klemme As Short)
        Try
            Select Case Me.AbgangSymbolTyp(Klemme)
                Case clsDef.enmVerteilerTyp.Einziger : Me.Visuals_Einziger = Nothing
                Case clsDef.enmVerteilerTyp.Erster : Me.Visuals_Erster = Nothing
                Case clsDef.enmVerteilerTyp.Letzter : Me.Visuals_Letzter = Nothing
                Case clsDef.enmVerteilerTyp.Mitte
                    If Not Me.Visuals_Mitte Is Nothing AndAlso Me.Visuals_Mitte.GetUpperBound(0) >= Klemme - 2 Then
                        Me.Visuals_Mitte(Klemme - 2) = Nothing
                    End If
            End Select
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub
    ''' <summary>
    ''' Cached symbols, one per shape. Middle terminals are stored in an array indexed by
    ''' terminal-2. nur_Linie visuals are kept in a list read and written in sequence through
    ''' Index_nur_Linie.
    ''' </summary>
    Private Visuals_Einziger As DrawingVisual
    Private Visuals_Erster As DrawingVisual
    Private Visuals_Letzter As DrawingVisual
    Private Visuals_Mitte() As DrawingVisual
    Private Visuals_nur_Linie As New List(Of DrawingVisual)
    Private Index_nur_Linie As UInt16 = 0
    ''' <summary>
    ''' Returns the cached symbol, or Nothing if it must be built. nur_Linie requests are served in
    ''' call order: only a request for the Erster terminal resets the cursor to 0, and each
    ''' nur_Linie read advances it. Callers therefore need to request terminal 1 first in each
    ''' drawing pass.
    ''' </summary>
    Public Function GetSymbolVisual(ByVal Klemme As Short) As DrawingVisual
        Try
            Select Case Me.AbgangSymbolTyp(Klemme)
                Case clsDef.enmVerteilerTyp.Einziger : Return Me.Visuals_Einziger
                Case clsDef.enmVerteilerTyp.Erster : Index_nur_Linie = 0 : Return Me.Visuals_Erster
                Case clsDef.enmVerteilerTyp.Letzter : Return Me.Visuals_Letzter
                Case clsDef.enmVerteilerTyp.Mitte
                    If Not Me.Visuals_Mitte Is Nothing AndAlso Me.Visuals_Mitte.GetUpperBound(0) >= Klemme - 2 Then
                        Return Me.Visuals_Mitte(Klemme - 2)
                    End If
                Case Else
                    If Me.Visuals_nur_Linie.Count > Index_nur_Linie Then
                        Index_nur_Linie += CType(1, UInt16)
                        Return Visuals_nur_Linie(Index_nur_Linie - 1)
                    End If
            End Select
            Return Nothing
        Catch ex As Exception
            AppError.Message(ex, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Stores a freshly built symbol under the same classification. The middle-symbol array is
    ''' grown as needed, keeping existing entries. For nur_Linie, the cursor is advanced first, then
    ''' the slot is overwritten if it exists or the visual is appended. This mirrors the read order
    ''' of GetSymbolVisual.
    ''' </summary>
    Public Sub SetSymbolVisual(ByVal Klemme As Short, ByVal Visual As DrawingVisual)
        Try
            Dim typ As clsDef.enmVerteilerTyp = Me.AbgangSymbolTyp(Klemme)
            Select Case typ
                Case clsDef.enmVerteilerTyp.Einziger : Me.Visuals_Einziger = Visual
                Case clsDef.enmVerteilerTyp.Erster : Me.Visuals_Erster = Visual
                Case clsDef.enmVerteilerTyp.Letzter : Me.Visuals_Letzter = Visual
                Case clsDef.enmVerteilerTyp.Mitte
                    If Me.Visuals_Mitte Is Nothing Then
                        ReDim Visuals_Mitte(Klemme - 2)
                    ElseIf Me.Visuals_Mitte.GetUpperBound(0) < Klemme - 2 Then
                        ReDim Preserve Visuals_Mitte(Klemme - 2)
                    End If
                    Visuals_Mitte(Klemme - 2) = Visual
                Case Else
                    Index_nur_Linie += CType(1, UInt16)
                    If Me.Visuals_nur_Linie.Count >= Index_nur_Linie Then
                        Visuals_nur_Linie(Index_nur_Linie - 1) = Visual
                    Else
                        Visuals_nur_Linie.Add(Visual)
                    End If
            End Select
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub
    ''' <summary>
    ''' Fills info rows 1 to 11 for the selected terminal after the base class has filled its part.
    ''' Terminal 0 or a negative terminal stops after the base part with False. The rows shown
    ''' depend on Netz.ButtonStatus: test values in Pruefung mode, results from clsETNetz in
    ''' Berechnung mode, and otherwise only the connection text.
    ''' </summary>
    Public Overrides Function GetInfo(ByVal Klemme As Int16, ByRef ProjektInfo() As clsDef.stcInfoZeile) As Boolean
        Try
            MyBase.GetInfo(Klemme, ProjektInfo)
            If Klemme <= 0 Then Return False
            Dim textAnschluss As String = ""
            ' A free terminal shows an empty connection text. Otherwise the text lists the active
            ' phases and the PEN variant, e.g. L1, L3 and N_PE give "L1 / L3 / N / PE".
            If Me.IstKlemmeFrei(Klemme) Then
                textAnschluss = ""
            Else
                Dim lFlags As clsVerschaltung.LeiterFlags = Me.Zweig_Leiter(Klemme)
                If (lFlags And clsVerschaltung.LeiterFlags.L1) > 0 Then textAnschluss &= "L1 / "
                If (lFlags And clsVerschaltung.LeiterFlags.L2) > 0 Then textAnschluss &= "L2 / "
                If (lFlags And clsVerschaltung.LeiterFlags.L3) > 0 Then textAnschluss &= "L3 / "
                Select Case Me.Zweig_PEN(Klemme)
                    Case clsVerschaltung.enmPEN.PEN : textAnschluss &= "PEN"
                    Case clsVerschaltung.enmPEN.N_PE : textAnschluss &= "N / PE"
                    Case clsVerschaltung.enmPEN.PE : textAnschluss &= "PE"
                End Select
            End If

            SetInfoZeile(ProjektInfo(1), _
                         Anwendung.Translate("Endstromkreis"), _
                         If(Me.IstEndstromkreis(), _
                            Anwendung.Translate("ja"), _
                            Anwendung.Translate("nein")))
            If Netz.ButtonStatus = enmButtonStatus.Pruefung Then
                Dim textUend As String
                Dim textUzul As String
                ' Limits of zero or less are treated as not computed, and their row stays empty.
                ' The same rule applies to each current below.
                If Me.PruefenVerteilung.Strombegrenzung > 0 Then
                    textUend = Format(Me.PruefenVerteilung.Spannungsfall, "0.00") & " %"
                    textUzul = Format(Me.PruefenVerteilung.Grenzwert, "0.0") & " %"
                Else
                    textUend = ""
                    textUzul = ""
                End If
                Dim textIkv As String
                Dim textIks As String
                Dim textIkpMin As String
                Dim textIkpMax As String
                Dim textIZul As String
                If Me.PruefenVerteilung.Kurzschlussstrom_1pol_min > 0 Then
                    textIkpMin = SyviNor.clsTools.FormatEinheit(Me.PruefenVerteilung.Kurzschlussstrom_1pol_min, "A", "", " ", "", 3, 1.0E-20, 1)
                Else
                    textIkpMin = ""
                End If
                If Me.PruefenVerteilung.Kurzschlussstrom_2pol_min > 0 Then
                    textIks = SyviNor.clsTools.FormatEinheit(Me.PruefenVerteilung.Kurzschlussstrom_2pol_min, "A", "", " ", "", 3, 1.0E-20, 1)
                Else
                    textIks = ""
                End If
                If Me.PruefenVerteilung.Kurzschlussstrom_1pol_max > 0 Then
                    textIkpMax = SyviNor.clsTools.FormatEinheit(Me.PruefenVerteilung.Kurzschlussstrom_1pol_max, "A", "", " ", "", 3, 1.0E-20, 1)
                Else
                    textIkpMax = ""
                End If
                If Me.PruefenVerteilung.Kurzschlussstrom_3pol_max > 0 Then
                    textIkv = SyviNor.clsTools.FormatEinheit(Me.PruefenVerteilung.Kurzschlussstrom_3pol_max, "A", "", " ", "", 3, 1.0E-20, 1)
                Else
                    textIkv = ""
                End If
                If Me.PruefenVerteilung.Strombegrenzung > 0 Then
                    textIZul = SyviNor.clsTools.FormatEinheit(Me.PruefenVerteilung.Strombegrenzung, "A", "", " ", "", 3, 1.0E-20, 1)
                Else
                    textIZul = ""
                End If
                Dim textIaMin As String
                If Me.PruefenVerteilung.Ausloesestrom_min > 0 Then
                    textIaMin = SyviNor.clsTools.FormatEinheit(Me.PruefenVerteilung.Ausloesestrom_min, "A", "", " ", "", 3, 1.0E-20, 1)
                Else
                    textIaMin = ""
                End If

                Dim textTa As String = clsETNetz.FormatAbschaltzeit(Me.PruefenVerteilung.Abschaltzeit) & " (zul. " & T_zul & "s)"
                ' TN networks also show maximum and minimum short-circuit currents and the
                ' disconnection time. TT networks show the minimum tripping current instead. Both
                ' are hidden in the base version. Rows turn red when the matching FehlerStatus
                ' flag is set.
                Select Case Me.Netz.Param_NetzSystem
                    Case "TN"
                        SetInfoZeile(ProjektInfo(2), Anwendung.Translate("Anschluss"), textAnschluss)
                        SetInfoZeile(ProjektInfo(4), Anwendung.Translate("bei Strombegrenzung"), textIZul, Color_AnlagenplanText)
                        SetInfoZeile(ProjektInfo(5), Anwendung.Translate("Grenzwert"), textUzul, Color_AnlagenplanText)
                        If Not Anwendung.IstBasisversion Then
                            SetInfoZeile(ProjektInfo(7), Anwendung.Translate("Ik Max {0}-pol", "1"), textIkpMax, Color_AnlagenplanText)
                            SetInfoZeile(ProjektInfo(8), Anwendung.Translate("Ik Max {0}-pol", "3"), textIkv, Color_AnlagenplanText)

                            SetInfoZeile(ProjektInfo(9), Anwendung.Translate("Ik Min {0}-pol", "1"), textIkpMin, Color_AnlagenplanText)
                            SetInfoZeile(ProjektInfo(10), Anwendung.Translate("Ik Min {0}-pol", "2"), textIks, Color_AnlagenplanText)
                            If Not (Me.FehlerStatus And FlagFehlerStatus.Fehler_Kurzschlussschutz) = 0 Then
                                SetInfoZeile(ProjektInfo(11), Anwendung.Translate("Abschaltzeit"), textTa, Colors.Red)
                            Else
                                SetInfoZeile(ProjektInfo(11), Anwendung.Translate("Abschaltzeit"), textTa, Color_AnlagenplanText)
                            End If
                        End If
                    Case "TT"
                        SetInfoZeile(ProjektInfo(2), Anwendung.Translate("Anschluss"), textAnschluss)
                        SetInfoZeile(ProjektInfo(4), Anwendung.Translate("bei Strombegrenzung"), textIZul, Color_AnlagenplanText)
                        SetInfoZeile(ProjektInfo(5), Anwendung.Translate("Grenzwert"), textUzul, Color_AnlagenplanText)
                        If Not Anwendung.IstBasisversion Then
                            If Not (Me.FehlerStatus And FlagFehlerStatus.Fehler_Kurzschlussschutz) = 0 Then
                                SetInfoZeile(ProjektInfo(11), Anwendung.Translate("Auslösestrom"), textIaMin, Colors.Red)
                            Else
                                SetInfoZeile(ProjektInfo(11), Anwendung.Translate("Auslösestrom"), textIaMin, Color_AnlagenplanText)
                            End If
                        End If
                    Case Else
                        SetInfoZeile(ProjektInfo(2), Anwendung.Translate("Anschluss"), textAnschluss)
                        SetInfoZeile(ProjektInfo(4), Anwendung.Translate("bei Strombegrenzung"), textIZul, Color_AnlagenplanText)
                        SetInfoZeile(ProjektInfo(5), Anwendung.Translate("Grenzwert"), textUzul, Color_AnlagenplanText)
                End Select

                If Not (Me.FehlerStatus And FlagFehlerStatus.Fehler_Spannungsfall) = 0 Then
                    SetInfoZeile(ProjektInfo(3), Anwendung.Translate("Spannungsfall"), textUend, Colors.Red)
                Else
                    SetInfoZeile(ProjektInfo(3), Anwendung.Translate("Spannungsfall"), textUend, Color_AnlagenplanText)
                End If
            ElseIf Netz.ButtonStatus = enmButtonStatus.Berechnung Then

                SetInfoZeile(ProjektInfo(2), Anwendung.Translate("Anschluss"), textAnschluss)
                SetInfoZeile(ProjektInfo(3), Anwendung.Translate("Spannung U"), clsETNetz.GetUErgebnis(Me, False), Color_AnlagenplanText)
                SetInfoZeile(ProjektInfo(4), Anwendung.Translate("Spannungsfall"), clsETNetz.GetDeltaUErgebnis(Me), Color_AnlagenplanText)

                SetInfoZeile(ProjektInfo(5), Anwendung.Translate("bei Strom I"), clsETNetz.GetIErgebnis(Me, False), Color_AnlagenplanText)

                SetInfoZeile(ProjektInfo(9), Anwendung.Translate("Leistung") & " P", clsETNetz.GetPErgebnis(Me), Color_AnlagenplanText)
                SetInfoZeile(ProjektInfo(10), Anwendung.Translate("Leistung") & " Q", clsETNetz.GetQErgebnis(Me), Color_AnlagenplanText)
                SetInfoZeile(ProjektInfo(11), Anwendung.Translate("Leistung") & " S", clsETNetz.GetSErgebnis(Me), Color_AnlagenplanText)
            Else
                SetInfoZeile(ProjektInfo(2), Anwendung.Translate("Anschluss"), textAnschluss)
            End If

            Return True

        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try

    End Function

#End Region
    ''' <summary>
    ''' Snapshot of one terminal (0 stands for the incoming side) with its SLP position and
    ''' direction, used by SortiereAbgaengeSLP for sorting.
    ''' </summary>
    Public Class VerteilerKlemme
        Public Property Objekt As clsObjekt
        Public Property PositionNr As Int32
        Public Property Klemme As Int32
        Public Property Richtung As Int32
        Public Sub New(o As clsObjekt, pos As Int32, kl As Int32, richt As Int32)
            Me.Objekt = o
            Me.PositionNr = pos
            Me.Klemme = kl
            Me.Richtung = richt
        End Sub
    End Class
    ''' <summary>
    ''' Terminal 0 addresses the distributor's own SLP settings, and 1..Count address a terminal.
    ''' Any direction other than -1 is stored as 1, e.g. 0 becomes 1. Numbers outside 0..Count throw
    ''' ArgumentException.
    ''' </summary>
    Public Sub Set_ConfigSLP(PosNr As Int32, Richtung As Int32, Optional ByVal Klemme As Int16 = 0)
        If Klemme < 0 Or Klemme > Me.Out_Objekte.Count Then
            Throw New System.ArgumentException("Ungültige Klemme: " & Klemme)
        ElseIf Klemme = 0 Then
            Me.SLPPosNr = PosNr
            Me.SLPRichtung = If(Richtung = -1, -1, 1)
        Else
            Dim abg As stcVerteiler = Me.Out_Objekte(Klemme - 1)
            abg.SLP_PosNr = PosNr
            abg.SLP_Richtung = If(Richtung = -1, -1, 1)
            Me.Out_Objekte(Klemme - 1) = abg
        End If
    End Sub
    ''' <summary>
    ''' Reads what Set_ConfigSLP stores, with the same terminal rules. The direction is again
    ''' normalised to -1 or 1, so entries never set read as 1.
    ''' </summary>
    Public Sub Get_ConfigSLP(ByRef PosNr As Int32, ByRef Richtung As Int32, Optional ByVal Klemme As Int16 = 0)
        If Klemme < 0 Or Klemme > Me.Out_Objekte.Count Then
            Throw New System.ArgumentException("Ungültige Klemme: " & Klemme)
        ElseIf Klemme = 0 Then
            PosNr = Me.SLPPosNr
            Richtung = If(Me.SLPRichtung = -1, -1, 1)
        Else
            PosNr = Me.Out_Objekte(Klemme - 1).SLP_PosNr
            Richtung = If(Me.Out_Objekte(Klemme - 1).SLP_Richtung = -1, -1, 1)
        End If
    End Sub

#Region "SLP"
    ''' <summary>
    ''' Takes a 0-based list index, not a terminal number.
    ''' </summary>
    Public Property SLPAbgangKoordinateX(idxAbgang As Integer) As Integer
        Get
            Return Out_Objekte(idxAbgang).SLP_KoordinateX
        End Get
        Set(value As Integer)
            Dim abg As stcVerteiler = Out_Objekte(idxAbgang)
            abg.SLP_KoordinateX = value
            Out_Objekte(idxAbgang) = abg
        End Set
    End Property
    Public Property SLPIsPlanAbgang(idxAbgang As Integer) As Boolean
        Get
            Return Out_Objekte(idxAbgang).SLP_IsPlanAbgang
        End Get
        Set(value As Boolean)
            Dim abg As stcVerteiler = Out_Objekte(idxAbgang)
            abg.SLP_IsPlanAbgang = value
            Out_Objekte(idxAbgang) = abg
        End Set
    End Property
    Public ReadOnly Property SLPRichtungAbgang(idxAbgang As Integer) As Integer
        Get
            Return Out_Objekte(idxAbgang).SLP_Richtung
        End Get
    End Property
    ''' <summary>
    ''' Smallest SLP column over the distributor itself and each terminal. Example: own column 3 and
    ''' terminals at 2 and 5 give 2. The maximum below gives 5.
    ''' </summary>
    Public ReadOnly Property SLPKoordinateXMin As Integer
        Get
            Dim _x As Integer = SLPKoordinateX
            For i As Integer = 0 To Out_Objekte.Count - 1
                _x = Math.Min(_x, SLPAbgangKoordinateX(i))
            Next
            Return _x
        End Get
    End Property
    Public ReadOnly Property SLPKoordinateXMax As Integer
        Get
            Dim _x As Integer = SLPKoordinateX
            For i As Integer = 0 To Out_Objekte.Count - 1
                _x = Math.Max(_x, SLPAbgangKoordinateX(i))
            Next
            Return _x
        End Get
    End Property

    Public Overrides ReadOnly Property SLPHasVisual As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Renumbers the SLP positions of the input (terminal 0) and each terminal to consecutive
    ''' values and returns them sorted by position, then by direction. Entries that share a position
    ''' but have different directions keep one number. Example: (1, -1), (1, 1), (4, 1) become 1, 1,
    ''' 2. Two entries with the same position and direction are split into separate numbers.
    ''' </summary>
    Public Function SortiereAbgaengeSLP() As List(Of VerteilerKlemme)
        'Ziel: Klemmen auf die gleiche Höhe bringen
        Dim abgaenge As New List(Of VerteilerKlemme)
        Dim akt As Integer, ri As Integer
        Me.Get_ConfigSLP(akt, ri, 0)
        abgaenge.Add(New VerteilerKlemme(Me.In_Objekt, akt, 0, ri))

        Dim AnzahlAbgang As Int16 = Me.Anzahl_Out
        For Klemme = 1 To AnzahlAbgang
            Me.Get_ConfigSLP(akt, ri, Klemme)
            abgaenge.Add(New VerteilerKlemme(Me.Out_Objekte(Klemme - 1).Objekt, akt, Klemme, ri))
        Next


        'sortieren nach Position und Richtung
        Dim res As List(Of VerteilerKlemme) = (From abg In abgaenge Order By abg.PositionNr, abg.Richtung Select abg).ToList

        'Konfiguration der Ausgänge neu setzen und fortlaufend nummerieren
        Dim neuerPos As Integer = 0
        ' The starting values cannot match a real position, so the first entry always gets number
        ' 1.
        Dim last_akt As Int32 = Int32.MinValue
        Dim last_richt As Int32 = Int32.MinValue
        For Each abg In res
            Dim richt As Integer
            ' The old values are read from the object again. This works because each terminal
            ' occurs once in res and is rewritten only after being read.
            Me.Get_ConfigSLP(akt, richt, abg.Klemme)
            If last_akt <> akt OrElse (last_akt = akt AndAlso last_richt = richt) Then
                neuerPos += 1
            End If
            last_akt = akt
            last_richt = richt
            Me.Set_ConfigSLP(neuerPos, richt, abg.Klemme)
            abg.PositionNr = neuerPos

        Next

        Return res
    End Function


#Region "SLP_Darstellung-Neu"
    ''' <summary>
    ''' Draws the distributor in SLP view. The most recently pushed DrawingContext state is popped,
    ''' and the origin is moved to the leftmost column and the node's row. Nothing is drawn without
    ''' an incoming Verschaltung, because its conductors define the busbar.
    ''' </summary>
    Protected Overrides Sub UpdateVisualSLP(ByVal dc As DrawingContext, ByVal info As SLPUpdateInfo)


        dc.Pop()

        dc.PushTransform(New TranslateTransform(X2PxSLP(SLPKoordinateXMin), Y2PxSLP(SLPKoordinateY)))

        Dim verschaltung = Me.GetVerschaltungEingang()
        If verschaltung IsNot Nothing Then
            Dim offsetPx As Double = 110
            'Draw Verteiler
            dc.DrawTextEx(Me.Param_Name, New Windows.Point(offsetPx, 3), 250, FontWeights.Normal, Brushes.Gray, SLPTheme.FontSizeElement, TextAlignment.Left, False)
            ' If the visible range starts inside the node's column span, the name is repeated at
            ' that column so it stays visible.
            If info.KXStart > SLPKoordinateXMin AndAlso info.KXStart <= SLPKoordinateXMax Then
                offsetPx += X2PxSLP(info.KXStart - SLPKoordinateXMin + 1)
                dc.DrawTextEx(Me.Param_Name, New Windows.Point(offsetPx, 3), 250, FontWeights.Normal, Brushes.Gray, SLPTheme.FontSizeElement, TextAlignment.Left, False)
            End If

            ' One busbar segment per column, 250 px each. The last segment is shortened to 60 %
            ' (150 px).
            For i As Integer = SLPKoordinateXMin To SLPKoordinateXMax
                Dim length As Double = 250 'px Pixel
                If i = SLPKoordinateXMax Then
                    length = 0.6 * length
                End If
                drawLeiterSLP(dc, verschaltung, length, X2PxSLP(i - SLPKoordinateXMin + 1))

            Next


            'Leitername zeichnen AM weitesten links
            Dim xL As Integer = SLPKoordinateXMin - 1
            ' Conductor names are drawn left of the origin, only when the visible range includes
            ' the column just left of the node.
            If info.KXStart <= xL AndAlso info.KXEnd > xL Then
                For Each lInfo In verschaltung.GetLeiterInfo()
                    If lInfo.IsPE = False Then
                        dc.DrawTextEx(lInfo.Name, New Windows.Point(-52, lInfo.Index * 20 - (12)), 50, FontWeights.Normal, Brushes.Black, SLPTheme.FontSizeElement + 2, TextAlignment.Right, False)
                    End If
                Next
            End If


            drawAbgaengeSLP(dc)

        End If
    End Sub
    ''' <summary>
    ''' Draws one horizontal line per non-PE conductor, at y = Index·20 relative to the given start
    ''' point, e.g. the conductor with Index 2 at 40 px.
    ''' </summary>
    Private Sub drawLeiterSLP(ByVal dc As DrawingContext, verschalt As clsVerschaltung, length As Double, Optional ByVal xStart As Double = 0, Optional ByVal yStart As Double = 0)
        dc.PushTransform(New TranslateTransform(xStart, yStart))
        For Each lInfo In verschalt.GetLeiterInfo()
            If lInfo.IsPE = False Then
                Dim yPx As Double = lInfo.Index * 20
                dc.DrawLine(SLPTheme.Pen, New Windows.Point(0, yPx), New Windows.Point(length, yPx))
            End If
        Next
        dc.Pop()
    End Sub
    Private Sub drawAbgaengeSLP(ByVal dc As DrawingContext)

        'Ausgänge einzeichnen
        Dim verschaltAbg As clsVerschaltung
        ' A free terminal gets the incoming Verschaltung from GetVerschaltungAbgang, so each
        ' terminal is drawn. Its label is its 1-based number.
        For i As Int32 = 0 To Out_Objekte.Count - 1
            Dim xAbg As Integer = Me.Out_Objekte(i).SLP_KoordinateX ' liegt vor Verbraucher od. Erzeuger
            Dim relKx As Integer = xAbg - SLPKoordinateXMin + 1
            Dim abg As stcVerteiler = Me.Out_Objekte(i)
            verschaltAbg = Me.GetVerschaltungAbgang(i)
            'Ausgänge nach oben oder unten einzeichnen
            Me.drawAbgangSLP(dc, verschaltAbg, abg.SLP_Richtung = 1, (i + 1).ToString, X2PxSLP(relKx))
        Next

        'Ausgang nach links einzeichnen
        Dim verschaltung As clsVerschaltung = Me.GetVerschaltungEingang
        ' The input is drawn the same way at the node's own column, without a label.
        Me.drawAbgangSLP(dc, verschaltung, Me.SLPRichtung = 1, Nothing, X2PxSLP(SLPKoordinateX - SLPKoordinateXMin + 1))

    End Sub
    ''' <summary>
    ''' For each non-PE conductor, draws a vertical line at x = Index·20 from that conductor's
    ''' busbar row (also Index·20) up to 0, or down to 100 when isNachUnten is set. A dot marks the
    ''' junction. Example: Index 2 gives a line at x 40 from y 40 to y 100 when going down.
    ''' </summary>
    Private Sub drawAbgangSLP(ByVal dc As DrawingContext, ByVal verschaltAbg As clsVerschaltung, ByVal isNachUnten As Boolean, ByVal label As String, ByVal xStart As Double)
        If verschaltAbg IsNot Nothing Then
            dc.PushTransform(New TranslateTransform(xStart, 0))
            For Each lInfo In verschaltAbg.GetLeiterInfo()
                If lInfo.IsPE = False Then
                    Dim xL As Double = lInfo.Index * 20
                    Dim yL As Double = xL
                    Dim yR As Double = 0
                    If isNachUnten = True Then
                        yR = 100
                    End If
                    dc.DrawLine(SLPTheme.Pen, New Windows.Point(xL, yL), New Windows.Point(xL, yR))
                    ' Kreis für den Leiter
                    dc.DrawEllipse(Brushes.Black, Nothing, New Windows.Point(xL, yL), 3.0, 3.0)
                    'Darstellung -- Label des Abgangs aus der Klemme
                    If Not String.IsNullOrWhiteSpace(label) Then
                        ' The label sits near the end of the line: at y 83 for downward terminals,
                        ' otherwise at the top.
                        Dim yRand As Double = 0
                        If isNachUnten = True Then
                            yRand = 83
                        End If
                        dc.DrawTextEx(label, New Windows.Point(-23, yRand), 35, FontWeights.Normal, Brushes.Black, SLPTheme.FontSizeElement, TextAlignment.Right, False)
                    End If
                End If
            Next
            dc.Pop()
        End If
    End Sub

#End Region
#End Region

End Class
