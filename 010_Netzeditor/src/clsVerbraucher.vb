' Models an electrical consumer in the network editor: its settings live as strings in the
' inherited Param dictionary, read and written through typed Param_ properties and the default
' indexer. A single upstream distribution (clsVerteilung) feeds the consumer through the
' IConnectIN methods, and the clsVerschaltung built in the constructor tells which outer
' conductors (L1–L3) and PE/PEN arrangement are used. The load-flow side fills the terminal
' voltages through U, then Berechne_Strom turns the rated power into terminal currents with a
' constant-power or constant-impedance model, and P and Q read power back from U and I. The
' remaining members produce info-panel rows, the distribution-board view (VAP) and the single-line
' plan (SLP).
Imports InstromKernel
Imports WPFControls

Public Class clsVerbraucher
    Inherits VerteilerObjekt
    Implements clsObjekt.IConnectIN
    Implements clsObjekt.ILoadSave
    Implements clsObjekt.IStrom
    Implements clsObjekt.IVerschaltung
#Region " Konstante "
    Private Const cVerbraucherStandardtyp As Integer = 0

    ''' <summary>
    ''' Parameter key names: each is a key in the Param dictionary and the name accepted by the
    ''' default indexer; the constructor must register every key, because the indexer setter only
    ''' stores keys that already exist.
    ''' </summary>
    Private Const cParam_VerbraucherID As String = "VerbraucherID"
    Private Const cParam_SymbolID As String = "SymbolID"
    Private Const cParam_Last As String = "Last"
    Private Const cParam_Uess As String = "Uess"
    Private Const cParam_Sternpunkt As String = "Sternpunkt"
    Private Const cParam_KonstLeistung As String = "KonstLeistung"
    Private Const cParam_Steckdose As String = "Steckdose"
    Private Const cParam_PNenn As String = "PNenn"
    Private Const cParam_QNenn As String = "QNenn"
    Private Const cParam_Cos As String = "Cos"
    Private Const cParam_AnlaufStrom As String = "AnlaufStrom"
    Private Const cParam_AnlaufCos As String = "AnlaufCos"
    Private Const cParam_Anlauf As String = "Anlauf"
    Private Const cParam_An As String = "An"
    Private Const cParam_Anforderung As String = "Anforderung"
    Private Const cParam_Schutzpegel As String = "Schutzpegel"
    Private Const cParam_Betriebsmittelkennzeichen As String = "Betriebsmittelkennzeichen"
    Private Const cParam_Wirkungsgrad As String = "Wirkungsgrad"
    Private Const cParam_VerteilerplanGeeignet As String = "VerteilerplanGeeignet"
    Private Const cParam_Baustromverteilerelement As String = "Baustromverteilerelement"

#End Region
#Region " Variable "
    ''' <summary>
    ''' Conductor configuration created from Param in the constructor; the current calculation, info
    ''' text and SLP drawing all read L1/L2/L3, AnzahlAussenleiter and Param_PEN from it.
    ''' </summary>
    Private _Verschaltung As clsVerschaltung

    ''' <summary>
    ''' In-Anschluss : Verteiler
    ''' </summary>
    Private In_Verteilung As clsVerteilung

    ''' <summary>
    ''' Spannung U zu den Klemmen 0, 1, 2, 3
    ''' </summary>
    Private _U(3) As SyviNor.Komplex
    ''' <summary>
    ''' Strom zu den Klemmen 0, 1, 2, 3
    ''' </summary>
    Private _I(3) As SyviNor.Komplex

    ''' <summary>
    ''' Only stored and returned by the Baustromverteiler property; nothing else in this class reads
    ''' it.
    ''' </summary>
    Private _Baustromverteiler As clsBaustromverteiler

    ''' <summary>
    ''' Name von Verbrauchern
    ''' </summary>
    Public TextVisualName As clsObjekt.TextDrawingVisual
    ''' <summary>
    ''' P, Q, S von Verbrauchern
    ''' </summary>
    Public TextVisualPQS As clsObjekt.TextDrawingVisual
#End Region
    ''' <summary>
    ''' Sets every parameter default before creating the Verschaltung, so CreateIN sees a fully
    ''' populated Param dictionary; VerbraucherID defaults to "0", so a fresh consumer counts as
    ''' defined and Wirkungsgrad defaults to 100, making the 100/Wirkungsgrad scale factor 1.
    ''' </summary>
    Sub New(ByVal Netz As clsNetz)
        MyBase.New(Netz, clsDef.enmClassID.Verbraucher)

        Param(cParam_AnzeigenBez) = "True"

        In_Verteilung = Nothing

        Param(cParam_VerbraucherID) = "0"
        Param(cParam_SymbolID) = "-1"
        Param(cParam_Last) = "False"
        Param(cParam_Uess) = "False"
        Param(cParam_Sternpunkt) = "False"
        Param(cParam_KonstLeistung) = "False"
        Param(cParam_Steckdose) = "False"
        Param(cParam_PNenn) = "0"
        Param(cParam_QNenn) = "0"
        Param(cParam_Cos) = "0"
        Param(cParam_AnlaufStrom) = "0"
        Param(cParam_AnlaufCos) = "0"
        Param(cParam_Anlauf) = "False"
        Param(cParam_An) = "True"
        Param(cParam_Anforderung) = ""
        Param(cParam_Schutzpegel) = "0"
        Param(cParam_Betriebsmittelkennzeichen) = ""
        Param(cParam_Wirkungsgrad) = "100"
        Param(cParam_VerteilerplanGeeignet) = "True"
        Param(cParam_Baustromverteilerelement) = "False"

        ' Must follow the Param defaults above, since the Verschaltung is built from this same
        ' dictionary.
        _Verschaltung = clsVerschaltung.CreateIN(Me, Param)

        PLE = 1

        SetReiheneinbaumodul(True)
    End Sub

#Region " Properties "
    ''' <summary>
    ''' gibt an, ob das Objekt vom Typ Definiert ist, oder nicht (Verbraucher / Pseudoelement)
    ''' </summary>
    Public Overrides ReadOnly Property IstDefiniert() As Boolean
        Get
            ' -1 marks a pseudo element; the default ID "0" therefore counts as defined.
            Return (Me.Param_VerbraucherID <> -1)
        End Get
    End Property
    Public Property Baustromverteiler() As clsBaustromverteiler
        Get
            Return _Baustromverteiler
        End Get
        Set(ByVal value As clsBaustromverteiler)
            _Baustromverteiler = value
        End Set
    End Property
    Public ReadOnly Property Verschaltung() As clsVerschaltung Implements clsObjekt.IVerschaltung.Verschaltung
        Get
            Return _Verschaltung
        End Get
    End Property
    Public ReadOnly Property PNennAsText() As String
        Get
            ' A zero power yields an empty string so list cells stay blank instead of showing 0 W.
            If (Me.Param_PNenn <> 0.0R) Then
                PNennAsText = SyviNor.clsTools.FormatEinheit(Me.Param_PNenn, "W")
            Else
                PNennAsText = ""
            End If
        End Get
    End Property
    Public ReadOnly Property QNennAsText() As String
        Get
            If Me.Param_QNenn <> 0.0R Then
                QNennAsText = SyviNor.clsTools.FormatEinheit(Me.Param_QNenn, "var")
            Else
                QNennAsText = ""
            End If
        End Get
    End Property
    Public ReadOnly Property CosAsText() As String
        Get
            ' The Double converts implicitly to text; zero is shown as an empty cell.
            If Me.Param_Cos <> 0.0R Then
                CosAsText = Me.Param_Cos
            Else
                CosAsText = ""
            End If
        End Get
    End Property
    Public ReadOnly Property AnAsText() As String
        Get
            If Me.Param_An Then
                AnAsText = Anwendung.Translate("ja")
            Else
                AnAsText = Anwendung.Translate("nein")
            End If
        End Get
    End Property
    Public ReadOnly Property AnforderungsklasseAsText() As String
        Get
            ' Tests the protection level rather than the Anforderung code, so a class is only
            ' shown when a Schutzpegel is set.
            If Me.Param_Schutzpegel <> 0.0R Then
                AnforderungsklasseAsText = Me.Anforderungsklasse
            Else
                AnforderungsklasseAsText = ""
            End If
        End Get
    End Property
    Public ReadOnly Property SchutzpegelAsText() As String
        Get
            If Me.Param_Schutzpegel <> 0.0R Then
                ' Schutzpegel is held in kV; GetInfo multiplies by 1000 to show it in V.
                SchutzpegelAsText = Me.Param_Schutzpegel & " kV"
            Else
                SchutzpegelAsText = ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' A starting (Anlauf) consumer is never treated as constant power, so Berechne_Strom uses the
    ''' constant-impedance model for it.
    ''' </summary>
    Public ReadOnly Property KonstLeistung_ist() As Boolean
        Get
            If Me.Param_Anlauf Then
                KonstLeistung_ist = False
            Else
                KonstLeistung_ist = Me.Param_KonstLeistung
            End If
        End Get
    End Property
    ''' <summary>
    ''' Scheinleistung des Verbrauchers
    ''' </summary>
    Public ReadOnly Property SNenn() As Double
        Get
            ' When a power factor is set, Q is recomputed from P and Cos and Param_QNenn is
            ' ignored; otherwise the stored Q is used. Example: P = 1000 W, Cos = 0.8 gives Q =
            ' 1000·0.6/0.8 = 750 var and SNenn = 1250 VA. Efficiency is not applied here.
            Dim Cos As Double
            Dim P As Double
            Dim Q As Double

            Cos = Me.Param_Cos
            P = Me.Param_PNenn
            Q = Me.Param_QNenn

            If Math.Abs(P) > 0.0R Or Math.Abs(Q) > 0.0R Or Math.Abs(Cos) > 0.0R Then
                If Math.Abs(Cos) > 0.0R Then
                    Q = P * Math.Sqrt(1 - Cos ^ 2) / Cos
                End If

                SNenn = Math.Sqrt(P * P + Q * Q)
            Else
                SNenn = 0
            End If
        End Get
    End Property
    Public ReadOnly Property QNenn_ist() As Double
        Get
            ' Reactive power drawn from the supply, scaled by 100/Wirkungsgrad. During a start in
            ' a Gewerbebau network the starting power factor is used; otherwise a stored Q wins,
            ' and only when Q is 0 is it derived from Cos. Example: P = 1000 W, Wirkungsgrad 80,
            ' Cos 0.8 gives 1000·1.25·0.6/0.8 = 937.5 var. Power factors outside (0, 1] yield 0.
            If Me.Netz.IstGewerbebau AndAlso Me.Param_Anlauf Then
                If Me.Param_AnlaufCos > 0 And Me.Param_AnlaufCos <= 1 Then
                    Dim Cosanlauf As Double = Me.Param_AnlaufCos
                    Return Me.Param_PNenn * (100 / Me.Param_Wirkungsgrad) * Math.Sqrt(1 - Cosanlauf * Cosanlauf) / Cosanlauf
                Else
                    Return 0
                End If
            ElseIf Me.Param_QNenn = 0 Then
                Dim Cos As Double = Me.Param_Cos

                If Cos > 0 And Cos <= 1 Then
                    Return Me.Param_PNenn * (100 / Me.Param_Wirkungsgrad) * Math.Sqrt(1 - Cos * Cos) / Cos
                Else
                    Return 0
                End If
            Else
                Return Me.Param_QNenn * (100 / Me.Param_Wirkungsgrad)
            End If
        End Get
    End Property
    Public ReadOnly Property S_ist() As SyviNor.Komplex
        Get
            ' Uses the stored P and Q directly, both scaled by 100/Wirkungsgrad; unlike QNenn_ist
            ' it does not derive Q from Cos.
            Return (100 / Me.Param_Wirkungsgrad) * SyviNor.Komplex.FromKartesisch(Me.Param_PNenn, Me.Param_QNenn)
        End Get
    End Property
    Public ReadOnly Property IstVerbraucher() As Boolean
        Get
            ' Counts as a consumer only when switched on, marked as a load, not a socket and with
            ' non-negative rated power.
            If Me.Param_An = False Then
                Return False
            ElseIf Me.Param_Last = False Then
                Return False
            ElseIf Me.Param_Steckdose Then
                Return False
            ElseIf Me.Param_PNenn < 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property ListenName() As String
        Get
            ' Avoids repeating the name when the catalogue title equals it or is blank; otherwise
            ' gives "Titel / Name".
            If Me.Param_Name = Me.Titel Then
                Return Me.Param_Name
            ElseIf String.IsNullOrEmpty(Trim(Me.Titel)) Then
                Return Me.Param_Name
            Else
                Return Me.Titel & " / " & Me.Param_Name
            End If
        End Get
    End Property
    Public ReadOnly Property IsVerteilerplanGeeignet() As Boolean
        Get
            Return Me.Param_VerteilerplanGeeignet
        End Get
    End Property
    Public Overrides ReadOnly Property BMKArtKuerzel() As String
        Get
            ' Equipment-code letter: "X" for sockets, "E" for all other consumers.
            If Me.Param_Steckdose Then
                Return "X"
            Else
                Return "E"
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property CanChangeReiheneinbaumodul() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' liefert bzw. setzt die angegebene Kenngröße des Objektes via Indexer
    ''' Der Parametername in den Klammern muss dem realen Kenngrößennamen entsprechen
    ''' </summary>
    Default Public Overrides Property Parameter(ByVal ParamName As String) As String
        Get
            ' nicht inbox -> Verschaltung
            Dim Wert As String = Nothing

            ' Own parameters take precedence; only unknown names are forwarded.
            If Me.Param.TryGetValue(ParamName, Wert) Then
                Return Wert
            End If

            ' Names prefixed "V_" are forwarded to the Verschaltung with the prefix removed, so
            ' "V_X" reads its parameter "X"; any other unknown name yields an empty string.
            If Left(ParamName, 2) = "V_" Then
                If Me.Verschaltung IsNot Nothing Then Return Me.Verschaltung.Parameter(Mid(ParamName, 3))
            End If

            Return ""
        End Get
        Set(ByVal value As String)
            ' Only keys registered in the constructor are stored; an unknown key without the "V_"
            ' prefix is dropped without error.
            If Me.Param.ContainsKey(ParamName) Then
                Select Case ParamName
                    Case cParam_VerbraucherID
                        ' A changed catalogue ID refreshes the object status; an unchanged value
                        ' leaves the property early without writing.
                        If Me.Param.Item(cParam_VerbraucherID) <> value Then
                            Me.Param.Item(cParam_VerbraucherID) = value
                            Me.RefreshStatus()
                        Else
                            ' unverändert
                            Exit Property
                        End If
                    Case cParam_SymbolID, cParam_AnzahlGeraete
                        ' Symbol or device count changes discard the cached SymbolVisual, since
                        ' both affect the drawn symbol.
                        If Me.Param.Item(ParamName) <> value Then
                            Me.Param.Item(ParamName) = value
                            Me.SymbolVisual = Nothing
                        Else
                            ' unverändert
                            Exit Property
                        End If
                    Case Else
                        Me.Param.Item(ParamName) = value
                End Select
            Else
                If Left(ParamName, 2) = "V_" Then
                    If Me.Verschaltung IsNot Nothing Then Me.Verschaltung.Parameter(Mid(ParamName, 3)) = value
                End If
            End If
        End Set
    End Property

    Public Property Param_VerbraucherID() As Integer
        Get
            ' Str$ and Val both use the invariant format with a period as decimal separator, so
            ' stored values do not depend on the user's locale; Val also skips the leading space
            ' that Str$ puts before non-negative numbers.
            Return Val(Me.Parameter(cParam_VerbraucherID))
        End Get
        Set(ByVal value As Integer)
            Me.Parameter(cParam_VerbraucherID) = Str$(value)

        End Set
    End Property

    Public Property Param_SymbolID() As Short
        Get
            Return Val(Me.Parameter(cParam_SymbolID))
        End Get
        Set(ByVal value As Short)
            Me.Parameter(cParam_SymbolID) = Str$(value)
        End Set
    End Property

    Public Property Param_Last() As Boolean
        Get
            Return CBool(Me.Parameter(cParam_Last))
        End Get
        Set(ByVal value As Boolean)
            Me.Parameter(cParam_Last) = CStr(value)
        End Set
    End Property
    Public Property Param_Uess() As Boolean
        Get
            Return CBool(Me.Parameter(cParam_Uess))
        End Get
        Set(ByVal value As Boolean)
            Me.Parameter(cParam_Uess) = CStr(value)
        End Set
    End Property
    Public Property Param_Sternpunkt() As Boolean
        Get
            Return CBool(Me.Parameter(cParam_Sternpunkt))
        End Get
        Set(ByVal value As Boolean)
            Me.Parameter(cParam_Sternpunkt) = CStr(value)
        End Set
    End Property

    ''' <summary>
    ''' werden die Anschlüsse L1, L2, L3 konstant belastet oder nicht 
    ''' </summary>
    Public Property Param_KonstLeistung() As Boolean
        Get
            Return CBool(Me.Parameter(cParam_KonstLeistung))
        End Get
        Set(ByVal value As Boolean)
            Me.Parameter(cParam_KonstLeistung) = CStr(value)
        End Set
    End Property

    Public Property Param_Steckdose() As Boolean
        Get
            Return CBool(Me.Parameter(cParam_Steckdose))
        End Get
        Set(ByVal value As Boolean)
            Me.Parameter(cParam_Steckdose) = CStr(value)
        End Set
    End Property

    Public Property Param_PNenn() As Double
        Get
            Return (Val(Me.Parameter(cParam_PNenn)))
        End Get
        Set(ByVal value As Double)
            ' Writes only when the value passed through ZahlSignifikant with 5 gives a different
            ' string than the one stored, so repeated assignments of the same value change
            ' nothing.
            If (Me.Parameter(cParam_PNenn) <> Str(SyviNor.clsTools.ZahlSignifikant(value, 5))) Then Me.Parameter(cParam_PNenn) = Str(SyviNor.clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_QNenn() As Double
        Get
            Return Val(Me.Parameter(cParam_QNenn))
        End Get
        Set(ByVal value As Double)
            If (Me.Parameter(cParam_QNenn) <> Str(SyviNor.clsTools.ZahlSignifikant(value, 5))) Then Me.Parameter(cParam_QNenn) = Str(SyviNor.clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Cos() As Double
        Get
            Return Val(Me.Parameter(cParam_Cos))
        End Get
        Set(ByVal value As Double)
            Me.Parameter(cParam_Cos) = Str(SyviNor.clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_AnlaufStrom() As Double
        Get
            Return Val(Me.Parameter(cParam_AnlaufStrom))
        End Get
        Set(ByVal value As Double)
            Me.Parameter(cParam_AnlaufStrom) = Str(SyviNor.clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property
    Public Property Param_AnlaufCos() As Double
        Get
            Return Val(Me.Parameter(cParam_AnlaufCos))
        End Get
        Set(ByVal value As Double)
            Me.Parameter(cParam_AnlaufCos) = Str(SyviNor.clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property
    Public Property Param_Anlauf() As Boolean
        Get
            Return CBool(Me.Parameter(cParam_Anlauf))
        End Get
        Set(ByVal value As Boolean)
            Me.Parameter(cParam_Anlauf) = CStr(value)
        End Set
    End Property
    Public Property Param_An() As Boolean
        Get
            Return CBool(Me.Parameter(cParam_An))
        End Get
        Set(ByVal value As Boolean)
            Me.Parameter(cParam_An) = CStr(value)
        End Set
    End Property
    Public Property Param_Anforderung() As String
        Get
            Return (Me.Parameter(cParam_Anforderung))
        End Get
        Set(ByVal value As String)
            Me.Parameter(cParam_Anforderung) = value
        End Set
    End Property
    ''' <summary>
    ''' Maps the stored code A/B/C/Kombi to the class text "1"/"2"/"3"/"Kombi (1+2)"; an empty or
    ''' unknown code reads as "?".
    ''' </summary>
    Public Property Anforderungsklasse() As String
        Get
            Select Case Me.Param_Anforderung
                Case "A"
                    Return "1"
                Case "B"
                    Return "2"
                Case "C"
                    Return "3"
                Case "Kombi"
                    Return "Kombi (1+2)"
                Case Else
                    Return "?"
            End Select
        End Get
        Set(ByVal value As String)
            ' The reverse mapping; any other text leaves Param_Anforderung unchanged.
            Select Case value
                Case "1"
                    Me.Param_Anforderung = "A"
                Case "2"
                    Me.Param_Anforderung = "B"
                Case "3"
                    Me.Param_Anforderung = "C"
                Case "Kombi (1+2)"
                    Me.Param_Anforderung = "Kombi"
            End Select
        End Set
    End Property
    Public ReadOnly Property VerbraucherTyp() As String
        Get
            Return Me.Titel
        End Get
    End Property

    Public Property Param_Schutzpegel() As Double
        Get
            Return Val(Me.Parameter(cParam_Schutzpegel))
        End Get
        Set(ByVal value As Double)
            Me.Parameter(cParam_Schutzpegel) = Str(SyviNor.clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property

    Public ReadOnly Property Titel() As String
        Get
            Try
                ' The title comes from the consumer catalogue indexed by VerbraucherID; any
                ' exception during the lookup gives an empty title.
                Return Verbraucher.clsVerbraucherDB.Titelliste(Me.Param_VerbraucherID)
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property
    Public Property Param_BMK() As String
        Get
            Return Me.Parameter(cParam_Betriebsmittelkennzeichen)
        End Get
        Set(ByVal value As String)
            Me.Parameter(cParam_Betriebsmittelkennzeichen) = value
        End Set
    End Property

    Public Property Param_Wirkungsgrad() As Double
        Get
            Return (Val(Me.Parameter(cParam_Wirkungsgrad)))
        End Get
        Set(ByVal value As Double)
            ' Values outside (0, 100] are ignored, keeping the 100/Wirkungsgrad factor used in the
            ' power and current formulas finite; for example 80 gives a factor of 1.25.
            If value > 0.0R And value <= 100.0R Then
                Me.Parameter(cParam_Wirkungsgrad) = Str(SyviNor.clsTools.ZahlSignifikant(value, 5))
            End If
        End Set
    End Property

    Public Property Param_VerteilerplanGeeignet() As Boolean
        Get
            Return CBool(Me.Parameter(cParam_VerteilerplanGeeignet))
        End Get
        Set(ByVal value As Boolean)
            Me.Parameter(cParam_VerteilerplanGeeignet) = CStr(value)
        End Set
    End Property

    Public Property Param_Baustromverteilerelement() As Boolean
        Get
            Return CBool(Me.Parameter(cParam_Baustromverteilerelement))
        End Get
        Set(ByVal value As Boolean)
            Me.Parameter(cParam_Baustromverteilerelement) = CStr(value)
        End Set
    End Property

    Public ReadOnly Property DatenStueckliste() As String
        Get
            ' Parts-list line made of the device count, the catalogue title and the formatted
            ' rated power.
            Return CStr(Me.Anzahl) & " x " & Me.VerbraucherTyp & " " & SyviNor.clsTools.FormatEinheit(Me.Param_PNenn, "W")
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Repoints the copy's upstream link to the copied counterpart of the source's distribution.
    ''' TryGetValue writes straight into In_Verteilung, so an unmapped source sets it to Nothing and
    ''' the function returns False. An unconnected source or ConnectIn = False leaves the link as it
    ''' is and returns True.
    ''' </summary>
    Public Function CopyConnect(ByVal oSrc As clsVerbraucher, ByVal dictObjektZuordnung As System.Collections.Generic.Dictionary(Of clsObjekt, clsObjekt), Optional ByVal ConnectIn As Boolean = True) As Boolean
        ' Verbindungen
        If (oSrc.In_Verteilung Is Nothing = False) AndAlso ConnectIn Then
            If dictObjektZuordnung.TryGetValue(oSrc.In_Verteilung, Me.In_Verteilung) = False Then Return False
        End If
        Return True
    End Function

#Region " IConnectIN "
    Public Function ConnectIN(ByVal Objekt As clsObjekt) As Boolean Implements clsObjekt.IConnectIN.ConnectIN
        ' The class-ID pair is checked first; only an allowed pairing is stored as this consumer's
        ' single upstream distribution, replacing any earlier one.
        If clsETNetz.IsValidConnection(Objekt.ClassID, Me.ClassID) Then
            Me.In_Verteilung = CType(Objekt, clsVerteilung) ' Verbindung herstellen
            Return True
        End If
        Return False
    End Function

    Public Function DisconnectIN(ByVal Objekt As clsObjekt) As Boolean Implements clsObjekt.IConnectIN.DisconnectIN
        ' Disconnects only when the given object is exactly the current upstream reference; any
        ' other object leaves the link and returns False.
        If Me.In_Verteilung Is Objekt Then
            Me.In_Verteilung = Nothing
            Return True
        End If
        Return False
    End Function

    Public Function Get_ConnectionIN(ByRef Objekt As clsObjekt) As Boolean Implements clsObjekt.IConnectIN.Get_ConnectionIN
        Objekt = Me.In_Verteilung
        Return (Objekt IsNot Nothing)
    End Function

    ''' <summary>
    ''' The terminal number comes from the upstream distribution; with no connection it is set to -1
    ''' and the result is False.
    ''' </summary>
    Public Function Get_KlemmeIN(ByRef Klemme As Short) As Boolean Implements clsObjekt.IConnectIN.Get_KlemmeIN
        If Me.In_Verteilung IsNot Nothing Then
            Get_KlemmeIN = Me.In_Verteilung.KlemmeNachObjekt(Me, Klemme)
        Else
            Klemme = -1
            Return False
        End If
    End Function
#End Region

#Region " ILoadSave "
    Public Function Save(ByVal DB As SyviNor.clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Save
        Return clsProjektDB.Save(DB, Me)
    End Function
    Public Function Load(ByVal DB As SyviNor.clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Load
        Return clsProjektDB.Load(DB, Me)
    End Function
#End Region
#Region " IStrom "
    Public ReadOnly Property Ub0() As Double Implements clsObjekt.IStrom.Ub0
        Get
            Ub0 = Me.Netz.Param_Ub0
        End Get
    End Property
    ''' <summary>
    ''' Spannungen zwischen den einzelnen Klemmen
    ''' </summary>
    Public Property U(ByVal Index As Short) As SyviNor.Komplex Implements clsObjekt.IStrom.U
        Get
            ' An index that was never assigned reads as a new zero value, so callers always get a
            ' usable number. Valid indices are 0 to 3, and terminal 0 is the reference that P, Q
            ' and the current models subtract.
            If (Me._U(Index) Is Nothing) Then
                U = SyviNor.Komplex.FromKartesisch(0, 0)
            Else
                U = Me._U(Index)
            End If
        End Get
        Set(ByVal value As SyviNor.Komplex)
            Me._U(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' Stromflüsse an den einzelnen Klemmen
    ''' </summary>
    Public Property I(ByVal Index As Short) As SyviNor.Komplex Implements clsObjekt.IStrom.I
        Get
            If Me._I(Index) Is Nothing Then
                I = SyviNor.Komplex.FromKartesisch(0, 0)
            Else
                I = Me._I(Index)
            End If
        End Get
        Set(ByVal value As SyviNor.Komplex)
            Me._I(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' fließende Wirkleistung in Richtung zum Netzknoten BP0 / BP1 / BP2 / BP3
    ''' muss bei "nicht eingebaut" angegeben werden
    ''' </summary>
    Public ReadOnly Property P(ByVal Index As Short) As Double Implements clsObjekt.IStrom.P
        Get
            ' Active power = Re((U(Index) − U(0)) · conj(I(Index))). Example: a voltage difference
            ' of 230 V with I = 10 − 5j A gives P = 2300 W; for Index 0 the difference is zero and
            ' so is P.
            With Me.U(Index) - Me.U(0)
                P = .Re * Me.I(Index).Re + .Im * Me.I(Index).Im
            End With
        End Get
    End Property
    ''' <summary>
    ''' fließende Blindleistung in Richtung zum Netzknoten BP0 / BP1 / BP2 / BP3
    ''' muss bei "nicht eingebaut" angegeben werden
    ''' </summary>
    Public ReadOnly Property Q(ByVal Index As Short) As Double Implements clsObjekt.IStrom.Q
        Get
            ' Reactive power = Im((U(Index) − U(0)) · conj(I(Index))). With the example above, Q =
            ' 0·10 − 230·(−5) = 1150 var.
            With Me.U(Index) - Me.U(0)
                Q = .Im * Me.I(Index).Re - .Re * Me.I(Index).Im
            End With
        End Get
    End Property
#End Region
    Public Overrides ReadOnly Property FehlerstatusText() As String
        Get
            Try
                ' This local variable shadows the field of the same name and receives the upstream
                ' link from Get_ConnectionIN.
                Dim In_Verteilung As clsVerteilung = Nothing
                Dim Ergebnis As String = Nothing

                ' Error text is only meaningful after a check run; in any other button mode a "not
                ' checked" text is returned.
                If Me.Netz.ButtonStatus <> clsDef.enmButtonStatus.Pruefung Then
                    Return (Anwendung.Translate("nicht geprüft"))
                End If

                If Me.Status = clsDef.enmObjektStatus.Fehler Then Ergebnis = clsETNetz.FehlerText(Me)

                ' Errors of the feeding distribution are appended on a new line, since they affect
                ' this consumer too.
                If Me.Get_ConnectionIN(In_Verteilung) AndAlso In_Verteilung.Status = clsDef.enmObjektStatus.Fehler Then
                    SyviNor.clsTools.StringListe(Ergebnis, clsETNetz.FehlerText(In_Verteilung), vbCrLf)
                End If

                If String.IsNullOrEmpty(Ergebnis) Then Return clsETNetz.StatusText(Me) Else Return Ergebnis
            Catch ex As Exception
                SyviNor.AppError.Message(ex)
                Return "?"
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Fills _I for all four terminals from the voltages already set through U and returns True on
    ''' success. The currents are reset first, so a consumer that is off, not a load or of
    ''' negligible power is left with fresh values and returns False. The model is picked by
    ''' KonstLeistung_ist, and the result is scaled by the device count.
    ''' </summary>
    Function Berechne_Strom() As Boolean
        Try
            Dim i As Short
            Dim STherm As SyviNor.Komplex
            Dim P As Double

            For i = 0 To 3
                Me._I(i) = New SyviNor.Komplex
            Next

            If Me.Param_An = False Then Return False
            If Me.Param_Last = False Then Return False

            P = Me.Param_PNenn

            ' Starting current in a Gewerbebau network: the thermal power is
            ' P·(100/Wirkungsgrad)·AnlaufStrom/Cos in magnitude, with the angle given by
            ' AnlaufCos. Example: P = 1000 W, Wirkungsgrad 100, ratio 6, Cos 0.8, AnlaufCos 0.4
            ' gives 3000 + 6874j VA, magnitude 7500 VA.
            If Netz.IstGewerbebau AndAlso Me.Param_Anlauf Then
                Dim Strom As Double = Me.Param_AnlaufStrom
                Dim Cos As Double = Me.Param_Cos
                Dim Cosanlauf As Double = Me.Param_AnlaufCos

                ' A zero operating power factor would divide by zero; the calculation stops here
                ' and the check module reports the error.
                If Cos = 0 Then Return False ' Fehler, wird vom CheckModul angezeigt

                STherm = P * (100 / Me.Param_Wirkungsgrad) * Strom * SyviNor.Komplex.FromKartesisch(Cosanlauf / Cos, Math.Sqrt(1 - Cosanlauf * Cosanlauf) / Cos)
            Else
                STherm = SyviNor.Komplex.FromKartesisch(P * (100 / Me.Param_Wirkungsgrad), Me.QNenn_ist)
            End If

            ' Returning before the model is chosen avoids dividing by a zero power in the
            ' constant-impedance formulas.
            If STherm.Betrag < 1.0E-20 Then Return False

            If Me.KonstLeistung_ist Then
                Berechne_Strom = Berechne_Strom_Konst_Leistung(STherm)
            Else
                Berechne_Strom = Berechne_Strom_Konst_Impedanz(STherm)
            End If

            If Berechne_Strom Then
                ' Conductors not used by the Verschaltung are forced back to a fresh value, so
                ' only connected terminals carry current.
                If Not Me.Verschaltung.L1 Then Me._I(1) = New SyviNor.Komplex
                If Not Me.Verschaltung.L2 Then Me._I(2) = New SyviNor.Komplex
                If Not Me.Verschaltung.L3 Then Me._I(3) = New SyviNor.Komplex

                ' The return current on terminal 0 is the negative sum of the outer-conductor
                ' currents, so all four terminal currents add up to zero.
                Me._I(0) = SyviNor.Komplex.FromKartesisch(-Me._I(1).Re - Me._I(2).Re - Me._I(3).Re, -Me._I(1).Im - Me._I(2).Im - Me._I(3).Im)

                For i = 0 To 3
                    ' Scales every terminal current by the device count, treating N identical
                    ' devices as N times the current of one.
                    Me._I(i) = SyviNor.Komplex.FromKartesisch(Me._I(i).Re * Me.Param_AnzahlGeraete, Me._I(i).Im * Me.Param_AnzahlGeraete)
                Next
            End If
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Constant-power model: each branch current is conj(S)/conj(U), computed as
    ''' (conj(S)/conj(U)²)·conj(U), so the current changes inversely with the voltage and the power
    ''' stays fixed. Returns False, with a message, when the connected conductors do not match the
    ''' configured count.
    ''' </summary>
    Private Function Berechne_Strom_Konst_Leistung(ByVal S As SyviNor.Komplex) As Boolean
        Try
            ' entspricht Regeln.xml #4
            Dim UEnde As Short

            Dim UAbzug As SyviNor.Komplex
            Dim I_Aussen(3) As SyviNor.Komplex

            Dim I_Y As SyviNor.Komplex
            Dim U0n As SyviNor.Komplex
            Dim i As Integer

            Select Case Me.Verschaltung.AnzahlAussenleiter
                Case 3
                    ' With three outer conductors the total power is shared equally, one third per
                    ' phase.
                    S = S / 3
                    If Me.Param_Sternpunkt Then
                        For i = 1 To 3
                            ' Star connection: each phase sees its voltage against terminal 0.
                            U0n = Me.U(i).GetKonjugiert - Me.U(0).GetKonjugiert
                            Me.I(i) = (S.GetKonjugiert / (U0n * U0n)) * U0n
                        Next
                    Else
                        For i = 1 To 3
                            ' Delta connection: branch i runs from conductor i to the next one,
                            ' and conductor 3 wraps back to 1 (1→2, 2→3, 3→1).
                            UEnde = i + 1
                            If UEnde = 4 Then UEnde = 1

                            UAbzug = Me.U(i).GetKonjugiert - Me.U(UEnde).GetKonjugiert
                            I_Aussen(i) = (S.GetKonjugiert / (UAbzug * UAbzug)) * UAbzug
                        Next
                        ' Each line current is the difference of the two delta branch currents
                        ' meeting at that conductor, for example I1 = I12 − I31.
                        Me.I(1) = I_Aussen(1) - I_Aussen(3)
                        Me.I(2) = I_Aussen(2) - I_Aussen(1)
                        Me.I(3) = I_Aussen(3) - I_Aussen(2)
                    End If
                Case 2
                    Dim UAnfang As Integer = -1
                    UEnde = -1

                    ' The first connected conductor becomes the start and the second the end; for
                    ' L1 and L3, start is 1 and end is 3.
                    If Me.Verschaltung.L1 Then
                        If UAnfang < 0 Then
                            UAnfang = 1
                        Else
                            UEnde = 1
                        End If
                    End If

                    If Me.Verschaltung.L2 Then
                        If UAnfang < 0 Then
                            UAnfang = 2
                        Else
                            UEnde = 2
                        End If
                    End If

                    If Me.Verschaltung.L3 Then
                        If UAnfang < 0 Then
                            UAnfang = 3
                        Else
                            UEnde = 3
                        End If
                    End If

                    If UAnfang <= 0 OrElse UEnde <= 0 Then
                        Anwendung.Fehler(Anwendung.Translate("Leiter-Leiter '{0}' ist nicht angeschlossen!", Me.Param_Name))
                        Return False
                    End If

                    UAbzug = Me.U(UAnfang).GetKonjugiert - Me.U(UEnde).GetKonjugiert
                    Me.I(UAnfang) = (S.GetKonjugiert / (UAbzug * UAbzug)) * UAbzug

                    ' Whatever flows in on one conductor flows out on the other.
                    Me.I(UEnde) = -Me.I(UAnfang)
                Case 1
                    Dim UAnfang As Integer = -1

                    ' With one outer conductor the last connected one found is used; it is fed
                    ' against terminal 0.
                    If Me.Verschaltung.L1 Then UAnfang = 1
                    If Me.Verschaltung.L2 Then UAnfang = 2
                    If Me.Verschaltung.L3 Then UAnfang = 3

                    If UAnfang <= 0 Then
                        Anwendung.Fehler(Anwendung.Translate("Leiter-Erde '{0}' ist nicht angeschlossen!", Me.Param_Name))
                        Return False
                    End If

                    I_Y = Me.U(UAnfang).GetKonjugiert - Me.U(0).GetKonjugiert
                    Me.I(UAnfang) = (S.GetKonjugiert / (I_Y * I_Y)) * I_Y
                Case Else
                    Return False
            End Select

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Constant-impedance model: the nominal power fixes an admittance, so the current grows
    ''' linearly with the actual voltage. PRUEF and GAIN reduce to S/Un² (Un0 for phase-to-ground,
    ''' Un for line-to-line), and the current is U·conj(S/Un²). Example: 1000 VA per phase at Un0 =
    ''' 230 V gives 4.35 A at 230 V but 3.91 A at 207 V.
    ''' </summary>
    Private Function Berechne_Strom_Konst_Impedanz(ByVal S As SyviNor.Komplex) As Boolean
        Try
            Dim i As Short
            Dim Ende As Short

            ' Strom von 1->2->3
            Dim U As SyviNor.Komplex() = New SyviNor.Komplex(3) {}

            Dim U_Dreieck As SyviNor.Komplex() = New SyviNor.Komplex(3) {}

            '  14.03.2006
            For i = 1 To 3
                ' All voltages are taken relative to terminal 0 before any branch voltages are
                ' formed from them.
                U(i) = Me.U(i) - Me.U(0)
            Next

            Select Case Me.Verschaltung.AnzahlAussenleiter
                Case 3
                    S = S / 3

                    If Me.Param_Sternpunkt Then
                        Dim I_N As SyviNor.Komplex

                        ' Star connection sizes the admittance with the phase-to-ground nominal
                        ' voltage Un0.
                        Dim PRUEF As Double = (Netz.Param_Un0 / S.Betrag) ^ 2

                        I_N = PRUEF * S

                        Dim GAIN As Double = I_N.Betrag ^ 2
                        I_N = I_N / GAIN

                        For i = 1 To 3
                            Me._I(i) = U(i) * I_N.GetKonjugiert
                        Next
                    Else
                        Dim I_D As SyviNor.Komplex
                        ' Delta connection sizes it with the line-to-line nominal voltage Un and
                        ' applies it to the difference of adjacent phase voltages, wrapping 3 back
                        ' to 1.
                        Dim PRUEF As Double = (Netz.Param_Un / S.Betrag) ^ 2

                        I_D = PRUEF * S
                        Dim GAIN As Double = I_D.Betrag ^ 2
                        I_D = I_D / GAIN

                        For i = 1 To 3
                            Ende = i + 1
                            If Ende = 4 Then Ende = 1

                            U_Dreieck(i) = (U(i) - U(Ende)) * I_D.GetKonjugiert
                        Next

                        ' As in the constant-power delta case, each line current is the difference
                        ' of its two branch currents.
                        Me._I(1) = U_Dreieck(1) - U_Dreieck(3)
                        Me._I(2) = U_Dreieck(2) - U_Dreieck(1)
                        Me._I(3) = U_Dreieck(3) - U_Dreieck(2)
                    End If
                Case 2
                    Dim Anfang As Integer = -1
                    Ende = -1

                    ' Start and end conductors are chosen in the same order as in the
                    ' constant-power model.
                    If Me.Verschaltung.L1 Then
                        If Anfang < 0 Then
                            Anfang = 1
                        Else
                            Ende = 1
                        End If
                    End If

                    If Me.Verschaltung.L2 Then
                        If Anfang < 0 Then
                            Anfang = 2
                        Else
                            Ende = 2
                        End If
                    End If

                    If Me.Verschaltung.L3 Then
                        If Anfang < 0 Then
                            Anfang = 3
                        Else
                            Ende = 3
                        End If
                    End If

                    If Anfang <= 0 Or Ende <= 0 Then
                        Anwendung.Fehler(Anwendung.Translate("Leiter-Leiter '{0}' ist nicht angeschlossen!", Me.Param_Name))
                        Return False
                    End If

                    Dim PRUEF As Double = (Netz.Param_Un / S.Betrag) ^ 2

                    Dim I_D As SyviNor.Komplex = PRUEF * S
                    Dim GAIN As Double = I_D.Betrag ^ 2
                    I_D = I_D / GAIN

                    Me._I(Anfang) = (U(Anfang) - U(Ende)) * I_D.GetKonjugiert
                    Me._I(Ende) = -Me._I(Anfang)
                Case 1
                    Dim Anfang As Integer = -1

                    If Me.Verschaltung.L1 Then Anfang = 1
                    If Me.Verschaltung.L2 Then Anfang = 2
                    If Me.Verschaltung.L3 Then Anfang = 3

                    If Anfang <= 0 Then
                        Anwendung.Fehler(Anwendung.Translate("Leiter-Erde '{0}' ist nicht angeschlossen!", Me.Param_Name))
                        Return False
                    End If
                    '  14.03.2006
                    Dim PRUEF As Double = (Netz.Param_Un0 / S.Betrag) ^ 2

                    Dim I_Y As SyviNor.Komplex = PRUEF * S
                    Dim GAIN As Double = I_Y.Betrag ^ 2
                    I_Y = I_Y / GAIN

                    Me._I(Anfang) = U(Anfang) * I_Y.GetKonjugiert
                Case Else
                    Return False
            End Select

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rated current from the nominal values only, without the network voltages. P and Q are scaled
    ''' by 100/Wirkungsgrad, and a set Cos replaces Q. S is divided by Un·√3 for three conductors,
    ''' by Un for two and by Un0 otherwise. Example: 10 kW, Cos 0.8, Un = 400 V, three conductors:
    ''' 12500/400/1.732 ≈ 18.0 A. An all-zero consumer gives 0 and True; on an exception Strom is
    ''' set to 0 and the default result False is returned.
    ''' </summary>
    Public Function Bemessungsstrom(ByRef Strom As Double) As Boolean
        Try
            Dim P As Double = Me.Param_PNenn * (100 / Me.Param_Wirkungsgrad)
            Dim Q As Double = Me.Param_QNenn * (100 / Me.Param_Wirkungsgrad)
            Dim Cos As Double = Me.Param_Cos

            If Math.Abs(P) > 0.0R Or Math.Abs(Q) > 0.0R Or Math.Abs(Cos) > 0.0R Then
                If Math.Abs(Cos) > 0.0R Then
                    Q = P * Math.Sqrt(1 - Cos * Cos) / Cos
                End If

                If Me.Verschaltung.AnzahlAussenleiter = 3 Then
                    Strom = Math.Sqrt(P * P + Q * Q) / Me.Netz.Param_Un / Math.Sqrt(3)
                ElseIf Me.Verschaltung.AnzahlAussenleiter = 2 Then
                    Strom = Math.Sqrt(P * P + Q * Q) / Me.Netz.Param_Un
                Else
                    Strom = Math.Sqrt(P * P + Q * Q) / Me.Netz.Param_Un0
                End If
                Return True
            Else
                Strom = 0
                Return True
            End If
        Catch ex As Exception
            Strom = 0
            SyviNor.AppError.Message(ex)
        End Try
    End Function
#Region " PlugIn Visual "
    ''' <summary>
    ''' The base reset runs first; then both text visuals are reset as well.
    ''' </summary>
    Public Overrides Sub ResetVisual()
        MyBase.ResetVisual()

        Me.TextVisualName.Reset()
        Me.TextVisualPQS.Reset()
    End Sub
#End Region
#Region " PlugIn VAP "
    Protected Overrides ReadOnly Property SymbolText() As String
        Get
            Return (Me.Param_Name2)
        End Get
    End Property

    Public Overrides ReadOnly Property Anzahl() As Short
        Get
            Return (Me.Param_AnzahlGeraete)
        End Get
    End Property

    ''' <summary>
    ''' The base rows are filled first; this method then sets rows 1–3 and 7–11 by index. Rows 4 and
    ''' 5 show computed P and Q in calculation mode, and the nominal values otherwise. A set
    ''' Anforderung overwrites rows 4 and 5 with class and protection level.
    ''' </summary>
    Public Overrides Function GetInfo(ByVal Position As Short, ByRef ProjektInfo() As clsDef.stcInfoZeile) As Boolean
        Try
            Dim Zeile As String
            Dim Ergebnis As String
            Dim Strom As Double

            MyBase.GetInfo(Position, ProjektInfo)

            ' Builds a connection text such as "L1 / L2 / L3 / PEN" from the Verschaltung.
            Zeile = ""
            If Me.Verschaltung.L1 Then Zeile = Zeile & "L1 / "
            If Me.Verschaltung.L2 Then Zeile = Zeile & "L2 / "
            If Me.Verschaltung.L3 Then Zeile = Zeile & "L3 / "

            If Me.Verschaltung.Param_PEN = clsVerschaltung.enmPEN.PEN Then
                Zeile = Zeile & "PEN"
            ElseIf Me.Verschaltung.Param_PEN = clsVerschaltung.enmPEN.N_PE Then
                Zeile = Zeile & "N / PE"
            ElseIf Me.Verschaltung.Param_PEN = clsVerschaltung.enmPEN.PE Then
                Zeile = Zeile & "PE"
            End If

            Me.SetInfoZeile(ProjektInfo(1), Anwendung.Translate("Verbrauchertyp"), Me.Titel)
            Me.SetInfoZeile(ProjektInfo(2), Anwendung.Translate("Anschluss"), Zeile)
            Me.SetInfoZeile(ProjektInfo(3), Anwendung.Translate("Anzahl"), CStr(Me.Anzahl))

            If Me.Netz.ButtonStatus = clsDef.enmButtonStatus.Berechnung Then
                Ergebnis = clsETNetz.GetPErgebnis(Me)
                ' "?" marks a result that is not available, so that row is left as the base set
                ' it.
                If Ergebnis <> "?" Then
                    Me.SetInfoZeile(ProjektInfo(4), Anwendung.Translate("Leistung") & " P", Ergebnis, clsDef.Color_AnlagenplanText)
                End If

                Ergebnis = clsETNetz.GetQErgebnis(Me)
                If Ergebnis <> "?" Then
                    Me.SetInfoZeile(ProjektInfo(5), Anwendung.Translate("Leistung") & " Q", Ergebnis, clsDef.Color_AnlagenplanText)
                End If
            Else
                If Me.Param_PNenn <> 0.0R Then
                    Me.SetInfoZeile(ProjektInfo(4), Anwendung.Translate("Leistung") & " P", SyviNor.clsTools.FormatEinheit(Me.Param_PNenn, "W"))
                End If

                If Me.Param_QNenn <> 0.0R Then
                    Me.SetInfoZeile(ProjektInfo(5), Anwendung.Translate("Leistung") & " Q", SyviNor.clsTools.FormatEinheit(Me.Param_QNenn, "var"))
                ElseIf Me.Param_Cos <> 0.0R Then
                    Me.SetInfoZeile(ProjektInfo(5), Anwendung.Translate("Leistungsfaktor"), CStr(Me.Param_Cos))
                End If

                If Me.Bemessungsstrom(Strom) Then
                    ' Bemessungsstrom gives the current of one device; it is multiplied by the
                    ' count here.
                    Me.SetInfoZeile(ProjektInfo(11), Anwendung.Translate("Verbraucherstrom"), SyviNor.clsTools.FormatEinheit(Me.Anzahl * Strom, "A", "0.0"))
                End If

            End If

            If Trim(Me.Param_Anforderung) <> "" Then
                Me.SetInfoZeile(ProjektInfo(4), Anwendung.Translate("Anforderungsklasse"), Me.Anforderungsklasse)
                ' Schutzpegel is stored in kV, so it is multiplied by 1000 and formatted in volts.
                Me.SetInfoZeile(ProjektInfo(5), Anwendung.Translate("Schutzpegel."), SyviNor.clsTools.FormatEinheit(Me.Param_Schutzpegel * 1000, "V"))
            End If
            If Me.Param_An Then
                Me.SetInfoZeile(ProjektInfo(7), Anwendung.Translate("Ein"), Anwendung.Translate("ja"))
            Else
                Me.SetInfoZeile(ProjektInfo(7), Anwendung.Translate("Ein"), Anwendung.Translate("nein"))
            End If

            If Me.Param_Anlauf Then
                Me.SetInfoZeile(ProjektInfo(8), Anwendung.Translate(cParam_Anlauf), Anwendung.Translate("ja"))
                Me.SetInfoZeile(ProjektInfo(9), Anwendung.Translate("Stromverhältnis"), Me.Param_AnlaufStrom)
                Me.SetInfoZeile(ProjektInfo(10), Anwendung.Translate("Leistungsfaktor"), Me.Param_AnlaufCos)
            End If

            Return True
        Catch ex As Exception
            SyviNor.AppError.Message(ex)
            Return False
        End Try
    End Function
#End Region
#Region " PlugIn Verteilerplan "
    ''' <summary>
    ''' Draws one cell per device side by side across VAPBreite, then the equipment code below the
    ''' symbols.
    ''' </summary>
    Protected Overrides Sub UpdateVisualVAP(ByVal dc As System.Windows.Media.DrawingContext)
        Dim Name1 As String = ""
        Dim Name2 As String = ""

        Name2Zeilig(Name1, Name2, 12)

        ' At least one cell is drawn, which also keeps the width division away from zero; for
        ' example VAPBreite 36 with 3 devices gives dx = 12.
        Dim nAnzahl As Integer = Math.Max(Me.Param_AnzahlGeraete, 1)
        Dim dx As Double = Me.VAPBreite / nAnzahl

        ' A background is only painted when the element is not a DIN-rail module.
        If Not Me.IsReiheneinbaumodul Then
            dc.DrawRectangle(Windows.Media.Brushes.WhiteSmoke, Nothing, New Windows.Rect(0, 0, Me.VAPBreite, Me.VAPHoehe))
        End If

        Dim x As Double = 0
        For NrGeraet As Integer = 0 To nAnzahl - 1
            Me.DrawHalbrahmenVAP(dc, x, dx)
            If Me.Param_SymbolID = 6 Then
                ' Allgemeinverbraucher
                Dim d As Double = 0.32 * Me.VAPHoehe
                ' Example: VAPHoehe 100 and dx 12 give d = min(32, 10.8) = 10.8, so the square
                ' always fits inside its cell.
                d = Math.Min(0.9 * dx, d) ' je kleiner die Schaltzelle, desto kleiner der Verbraucher

                dc.DrawRectangle(Windows.Media.Brushes.LightGray, Me.VAPPen, New Windows.Rect(x + (dx - d) / 2, (Me.VAPHoehe - d) / 2, d, d))
                Dim xm As Double = x + dx / 2
                dc.DrawEllipse(Windows.Media.Brushes.White, Me.VAPPen, New Windows.Point(xm, Me.VAPHoehe / 2), 0.4 * d, 0.4 * d)
                dc.DrawEllipse(Windows.Media.Brushes.White, Me.VAPPen, New Windows.Point(xm - d * 0.15, Me.VAPHoehe / 2), 2, 2)
                dc.DrawEllipse(Windows.Media.Brushes.White, Me.VAPPen, New Windows.Point(xm + d * 0.15, Me.VAPHoehe / 2), 2, 2)
            Else
                dc.DrawRectangle(Windows.Media.Brushes.LightGray, Me.VAPPen, New Windows.Rect(x, 0.3 * Me.VAPHoehe, dx, 0.4 * Me.VAPHoehe))

                ' The inner white frame is 4 units narrower than the cell, so it is skipped when
                ' that would leave no width.
                If dx > 4 Then
                    dc.DrawRectangle(Windows.Media.Brushes.White, Me.VAPPen, New Windows.Rect(x + 2, 0.3 * Me.VAPHoehe + 2, dx - 4, 0.4 * Me.VAPHoehe - 4))
                End If

                dc.DrawTextCentered("V", New Windows.Point(x, 0.35 * Me.VAPHoehe), dx, Windows.FontWeights.Bold, 7)
            End If

            x += dx
        Next

        Me.DrawBMK(dc, 0.7 * Me.VAPHoehe + 17)
    End Sub
#End Region

#Region " PlugIn SLP "
    Public Overrides ReadOnly Property SLPHasVisual() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' grafisches Erscheinungsbild für einen 1L-Plan zeichnen
    ''' </summary>
    Protected Overrides Sub UpdateVisualSLP(ByVal dc As System.Windows.Media.DrawingContext, ByVal info As clsObjekt.SLPUpdateInfo)
        ' SLPRichtung −1 draws the element mirrored; the push here must be matched by the pop at
        ' the end of this method.
        Dim bSpiegeln As Boolean = (Me.SLPRichtung = -1)

        If bSpiegeln Then pushSpiegeltransform(dc)

        ' Picks the single-line symbol by SymbolID; IDs 6 and 52 both use the socket drawing, and
        ' unlisted IDs fall back to the generic box.
        Select Case Me.Param_SymbolID
            Case 6 ' Allgemeinverbraucher
                drawSteckdoseSLP(dc, bSpiegeln)
            Case 0, 1, 2 ' Allgemein
                drawAllgemeinSLP(dc, bSpiegeln)
            Case 3, 4, 5
                drawSonstigesSLP(dc, bSpiegeln)
            Case 52
                drawSteckdoseSLP(dc, bSpiegeln)
            Case 47
                drawUeberspannungsschutzSLP(dc, bSpiegeln)
            Case Else
                drawSonstigesSLP(dc, bSpiegeln)
        End Select

        ' Second name line and equipment code, centred in a 250-unit-wide block below the symbol.
        Dim txt = Me.Param_Name2 & vbCrLf & Me.BMK
        dc.DrawTextEx(txt, New Windows.Point(-75, 115), 250, Windows.FontWeights.Normal, Windows.Media.Brushes.MediumBlue, clsDef.SLPTheme.FontSizeAbgang, Windows.TextAlignment.Center, bSpiegeln)
        If bSpiegeln Then popSpiegeltransform(dc)
    End Sub
    Private Sub drawAllgemeinSLP(ByVal dc As Windows.Media.DrawingContext, ByVal bSpiegeln As Boolean)
        ' Each non-PE conductor is drawn at x = Index·20, so L1, L2 and L3 sit at 20, 40 and 60.
        For Each oLeiter In Me.Verschaltung.GetLeiterInfo
            If oLeiter.IsPE Then Continue For

            Dim x As Double = oLeiter.Index * 20
            dc.DrawLine(x, 0, x, 30, clsDef.SLPTheme.Pen)
            dc.DrawRectangle(Windows.Media.Brushes.White, clsDef.SLPTheme.Pen, New Windows.Rect(x - 5, 30, 2 * 5, 2 * 6))
            dc.DrawRectangle(Windows.Media.Brushes.Black, clsDef.SLPTheme.Pen, New Windows.Rect(x - 5, 42, 2 * 5, 2 * 6))
            dc.DrawLine(x, 54, x, 58, clsDef.SLPTheme.Pen)
            dc.DrawLine(x - 3, 58, x + 3, 58, clsDef.SLPTheme.Pen)
        Next

        ' PE is drawn at x = 100 with a hook to its label, only when a separate PE exists (PE or
        ' N/PE); a PEN layout gets no PE branch.
        If (Me.Verschaltung.Param_PEN = clsVerschaltung.enmPEN.PE OrElse Me.Verschaltung.Param_PEN = clsVerschaltung.enmPEN.N_PE) Then
            Dim x As Double = 100

            dc.DrawLine(x, 0, x, 30, clsDef.SLPTheme.Pen)
            dc.DrawLine(x, 0, x + 20, 0, clsDef.SLPTheme.Pen)
            dc.DrawLine(x + 20, 0, x + 20, 10, clsDef.SLPTheme.Pen)
            dc.DrawTextCentered("PE", New Windows.Point(x + 10, 12), 20, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)

            ' wie bei allen Leitern außer PE
            dc.DrawRectangle(Windows.Media.Brushes.White, clsDef.SLPTheme.Pen, New Windows.Rect(x - 5, 30, 2 * 5, 2 * 6))
            dc.DrawRectangle(Windows.Media.Brushes.Black, clsDef.SLPTheme.Pen, New Windows.Rect(x - 5, 42, 2 * 5, 2 * 6))
            dc.DrawLine(x, 54, x, 58, clsDef.SLPTheme.Pen)
            dc.DrawLine(x - 3, 58, x + 3, 58, clsDef.SLPTheme.Pen)

        End If

        ' The device count is printed below the symbols.
        dc.DrawTextCentered("x " & Me.Param_AnzahlGeraete, New Windows.Point(10, 70), 80, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)
    End Sub
    ''' <summary>
    ''' Draws an arrester for each non-PE conductor and joins them with a bus at y = 65. A conductor
    ''' with Index 4 is labelled N, and the others "L1"–"L3", or just "L" when there is only one
    ''' outer conductor.
    ''' </summary>
    Private Sub drawUeberspannungsschutzSLP(ByVal dc As Windows.Media.DrawingContext, ByVal bSpiegeln As Boolean)
        ' Einstellung: Außenleiteranordnung ist egal
        ' neue Version (5.1.2011)
        Dim x0 As Double = -1
        Dim x1 As Double = -1
        Dim erster As Boolean = False

        For Each oLeiter In Me.Verschaltung.GetLeiterInfo
            If oLeiter.IsPE Then Continue For

            Dim x As Double = oLeiter.Index * 20
            x1 = x

            ' The first conductor fixes x0 and draws the dotted frame, which starts 30 units left
            ' of it and always ends at x = 110.
            If (x0 = -1) Then
                x0 = x
                erster = True

                Dim v As Double = x0 - 30
                dc.DrawRectangle(Windows.Media.Brushes.White, clsDef.SLPTheme.PenDot, New Windows.Rect(v, 0, 110 - v, 96))
            End If

            dc.DrawLine(x, 0, x, 25, clsDef.SLPTheme.Pen)
            dc.DrawRectangle(Windows.Media.Brushes.White, clsDef.SLPTheme.Pen, New Windows.Rect(x - 10, 25, 20, 25))
            dc.DrawLine(x, 25, x, 45, clsDef.SLPTheme.Pen)
            dc.DrawLine(x, 45, x - 4, 36, clsDef.SLPTheme.Pen)
            dc.DrawLine(x, 45, x + 4, 36, clsDef.SLPTheme.Pen)
            dc.DrawLine(x, 50, x, 65, clsDef.SLPTheme.Pen)
            ' Junction dots are skipped for the first conductor and for N; the earth junction at
            ' xm gets its own dot below.
            If erster = False AndAlso oLeiter.Index <> 4 Then
                dc.DrawEllipse(Windows.Media.Brushes.Black, Nothing, New Windows.Point(x, 65), 3, 3)
            End If
            If oLeiter.Index = 4 Then
                dc.DrawTextCentered("N", New Windows.Point(x + 1, 5), 15, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)
            ElseIf Me.Verschaltung.AnzahlAussenleiter > 1 Then
                dc.DrawTextCentered("L" & oLeiter.Index.ToString, New Windows.Point(x - 16, 5), 15, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)
            Else
                dc.DrawTextCentered("L", New Windows.Point(x - 16, 5), 15, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)
            End If

            erster = False
        Next

        dc.DrawLine(x0, 65, x1, 65, clsDef.SLPTheme.Pen)

        ' neu 5.1.2011
        Dim xm As Double = 40
        ' With one outer conductor the earth tap sits midway between the first and last conductor
        ' drawn; for L at 20 and N at 80 that gives xm = 50. Otherwise it stays at 40.
        If (Me.Verschaltung.AnzahlAussenleiter = 1) Then
            xm = (x0 + (x1 - x0) / 2)
        End If
        dc.DrawEllipse(Windows.Media.Brushes.Black, Nothing, New Windows.Point(xm, 65), 3, 3)
        dc.DrawLine(xm, 65, xm, 105, clsDef.SLPTheme.Pen)
        dc.DrawEllipse(Windows.Media.Brushes.Black, Nothing, New Windows.Point(xm, 105), 3, 3)

        ' The earth label reads PEN when the Verschaltung uses PEN and PE in all other cases.
        If Me.Verschaltung.Param_PEN <> clsVerschaltung.enmPEN.PEN Then
            dc.DrawTextCentered("PE", New Windows.Point(xm, 70), 30, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)
        Else
            dc.DrawTextCentered("PEN", New Windows.Point(xm, 70), 30, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)
        End If
    End Sub
    ''' <summary>
    ''' Generic symbol: conductor lines lead into a labelled box with the device count. A PE stub is
    ''' added unless PEN is used, and the catalogue title goes underneath.
    ''' </summary>
    Private Sub drawSonstigesSLP(ByVal dc As Windows.Media.DrawingContext, ByVal bSpiegeln As Boolean)
        For Each oLeiter In Me.Verschaltung.GetLeiterInfo
            If oLeiter.IsPE Then Continue For

            Dim x As Double = oLeiter.Index * 20
            dc.DrawLine(x, 0, x, 30, clsDef.SLPTheme.Pen)
        Next

        dc.DrawRectangle(Nothing, clsDef.SLPTheme.Pen, New Windows.Rect(10, 30, 80, 40))
        dc.DrawTextCentered("V", New Windows.Point(10, 31), 80, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement + 2, bSpiegeln)
        dc.DrawTextCentered("x " & Me.Param_AnzahlGeraete, New Windows.Point(10, 50), 80, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)
        If Me.Verschaltung.Param_PEN <> clsVerschaltung.enmPEN.PEN Then
            dc.DrawLine(90, 35, 110, 35, clsDef.SLPTheme.Pen)
            dc.DrawLine(110, 35, 110, 45, clsDef.SLPTheme.Pen)
            dc.DrawTextCentered("PE", New Windows.Point(95, 47), 30, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)
        End If
        dc.DrawTextEx(Me.Titel, New Windows.Point(10, 72), 250, Windows.FontWeights.Normal, Windows.Media.Brushes.Black, clsDef.SLPTheme.FontSizeElement, Windows.TextAlignment.Left, bSpiegeln)
    End Sub
    ''' <summary>
    ''' Draws a socket semicircle at the end of each non-PE conductor; only SymbolID 52 also draws a
    ''' plugged-in device below each socket, including the PE socket.
    ''' </summary>
    Private Sub drawSteckdoseSLP(ByVal dc As Windows.Media.DrawingContext, ByVal bSpiegeln As Boolean)
        For Each oLeiter In Me.Verschaltung.GetLeiterInfo
            If oLeiter.IsPE Then Continue For

            Dim x As Double = oLeiter.Index * 20
            dc.DrawLine(x, 0, x, 30, clsDef.SLPTheme.Pen)
            dc.DrawArc(Windows.Media.Brushes.White, clsDef.SLPTheme.Pen, New Windows.Rect(x - 8, 30, 16, 16), -180, 180)
            If Me.Param_SymbolID = 52 Then
                drawAllgVerbrAnDoseSLP(dc, x, 30)
            End If
        Next

        If (Me.Verschaltung.Param_PEN = clsVerschaltung.enmPEN.PE OrElse Me.Verschaltung.Param_PEN = clsVerschaltung.enmPEN.N_PE) Then
            Dim x As Double = 100

            dc.DrawLine(x, 0, x, 30, clsDef.SLPTheme.Pen)
            ' The short bar just above the PE socket marks it apart from the conductor sockets.
            dc.DrawLine(x - 7, 29, x + 7, 29, clsDef.SLPTheme.Pen)
            dc.DrawArc(Windows.Media.Brushes.White, clsDef.SLPTheme.Pen, New Windows.Rect(x - 8, 30, 16, 16), -180, 180)
            dc.DrawLine(x, 0, x + 20, 0, clsDef.SLPTheme.Pen)
            dc.DrawLine(x + 20, 0, x + 20, 10, clsDef.SLPTheme.Pen)
            dc.DrawTextCentered("PE", New Windows.Point(x + 10, 12), 20, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)

            ' wie bei allen Leitern außer PE
            If Me.Param_SymbolID = 52 Then
                drawAllgVerbrAnDoseSLP(dc, x, 30)
            End If
        End If

        dc.DrawTextCentered("x " & Me.Param_AnzahlGeraete, New Windows.Point(10, 70), 80, Windows.FontWeights.Normal, clsDef.SLPTheme.FontSizeElement, bSpiegeln)
    End Sub
    ''' <summary>
    ''' All coordinates are offsets from the given socket position: a pin, a lead, a half-black box
    ''' from y+10 to y+28 and a foot at y+34, drawn with the light pen.
    ''' </summary>
    Private Sub drawAllgVerbrAnDoseSLP(ByVal dc As Windows.Media.DrawingContext, ByVal x As Double, ByVal y As Double)
        dc.DrawRectangle(Windows.Media.Brushes.Black, Nothing, New Windows.Rect(x - 1, y + 1, 2, 4))
        dc.DrawLine(x, y + 5, x, y + 10, clsDef.SLPTheme.PenLight)
        dc.DrawRectangle(Windows.Media.Brushes.White, clsDef.SLPTheme.PenLight, New Windows.Rect(x - 4, y + 10, 8, 18))
        dc.DrawRectangle(Windows.Media.Brushes.Black, clsDef.SLPTheme.PenLight, New Windows.Rect(x - 4, y + 19, 8, 9))
        dc.DrawLine(x, y + 28, x, y + 34, clsDef.SLPTheme.PenLight)
        dc.DrawLine(x - 3, y + 34, x + 3, y + 34, clsDef.SLPTheme.PenLight)
    End Sub
#End Region
End Class
