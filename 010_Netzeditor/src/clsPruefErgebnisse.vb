' Holds the settings and the results for checking and calculating an electrical network plan.
' clsPruefParam keeps one on/off flag per named check, read from stored settings when it is
' constructed. clsPruefErgebnisse gets one clsPruefung entry per such name, so both dictionaries
' share the same keys. A run copies the flags into the results and rejects networks with undefined
' (grey) objects. It then transforms Baustromverteiler, builds a clsStruktur by recursion,
' calculates it with clsRechnen and, only when a project is given, checks it with clsPruefen. The
' transformation is reversed afterwards, and errors travel back through a ByRef exception.
Imports SyviNor
Imports InstromKernel
Imports WPFKernel
Imports WPFControls

''' <summary>
''' Result container for one run; Typ, e and the error flags are public fields written by the
''' checking code, and only UndefiniertFehler is set within this document.
''' </summary>
Public Class clsPruefErgebnisse
    Private _PruefParam As clsPruefParam
    Public Typ As New Dictionary(Of String, clsPruefung)
    Public SpannungsfallPruefmethode As Integer
    Public e As Exception
    Public KnotenFehler As Boolean
    Public VerbraucherFehler As Boolean
    Public ErdungFehler As Boolean
    Public UndefiniertFehler As Boolean
    Private _Neuzeichnen As Boolean

    ''' <summary>
    ''' Typ gets one entry per key of PruefParam.PruefMethoden, so indexing Typ with keys of the
    ''' same clsPruefParam, as AnlagePruefen does, finds every key; any other key throws
    ''' KeyNotFoundException.
    ''' </summary>
    Sub New(ByVal PruefParam As clsPruefParam)
        _PruefParam = PruefParam
        For Each i In PruefParam.PruefMethoden
            Typ.Add(i, New clsPruefung)
        Next
    End Sub

    ''' <summary>
    ''' Per-check state; Pruefen is copied from clsPruefParam before every run, while ok and
    ''' Geprueft start False.
    ''' </summary>
    Public Class clsPruefung
        Public Pruefen As Boolean = False
        Public ok As Boolean = False
        Public Geprueft As Boolean = False 'Anzeige, ob das Objekt geprüft wurde.(Verzweigte Knoten werden nur mit einem Kabel geprüft)
    End Class

    Public Property Neuzeichnen() As Boolean
        Get
            Return _Neuzeichnen
        End Get
        Set(ByVal Value As Boolean)
            _Neuzeichnen = Value
        End Set
    End Property

    Private _FehlerText As String
    Public Property FehlerText() As String
        Get
            Return _FehlerText
        End Get
        Set(ByVal Value As String)
            _FehlerText = Value
        End Set
    End Property

    ''' <summary>
    ''' Dieselbe Ausnahme wie das Feld e.
    ''' </summary>
    Public Property Exception() As System.Exception
        Get
            Return e
        End Get
        Set(ByVal Value As System.Exception)
            e = Value
        End Set
    End Property

    Public ReadOnly Property Pruefparam() As clsPruefParam
        Get
            Return _PruefParam
        End Get
    End Property
End Class


Public Class clsPruefParam
    Implements clsDef.IParam

    '*************Prüfparameter********************
    Private Struktur As clsStruktur

    ''' <summary>
    ''' Maps each check name to "1" or "0" as set by AddPruefmethde; the Pruefen setter later stores
    ''' a Boolean here, which becomes text that CBool still reads back correctly.
    ''' </summary>
    Dim Param As Dictionary(Of String, String) = New Dictionary(Of String, String) '(Name,Wert)

    'Prüfparam
    Public Const ZEIT_fuer_Ausloesestrom = 5.0 'in Sekunden
    Public Const PRUEFUNG_Leiterzuordnung = "Leiterzuordnung" 'Leiterzahl von Import-Trafo und Anschlusspunkt, Leiterzahl Verbraucher und Zuleitungskabel muss übereinstimmen etc.
    Public Const PRUEFUNG_StaffelungSchutzorgane = "StaffelungSchutzorgane"
    Public Const PRUEFUNG_Spannungsfall = "Spannungsfall"
    Public Const PRUEFUNG_Ueberstromschutz = "Ueberstromschutz"
    Public Const PRUEFUNG_VerbraucherVersorgung = "VerbraucherVersorgung"
    Public Const PRUEFUNG_LastenVersorgung = "LastenVersorgung"
    Public Const PRUEFUNG_Abschaltbedingung = "Abschaltbedingung"

    Public Const PRUEFUNG_LeiterzuordnungPole = "LeiterzuordnungPole" 'Anzahl der Pole eines Objekts muss mit der Anzahl der obere Anschlußpole übereinstimmen
    Public Const PRUEFUNG_LeiterzuordnungPoleEindeutig = "LeiterzuordnungPoleEindeutig"
    Public Const PRUEFUNG_Selektivitaet = "Selektivitaet"
    Public Const PRUEFUNG_Adernanzahl = "Adernanzahl"

    ''' <summary>
    ''' Display text and flags per check, keyed by the same names as Param.
    ''' </summary>
    Private PruefungEinstellungen As New Dictionary(Of String, PruefungEinstellung)

    Private Structure PruefungEinstellung
        Dim Bezeichnung As String
        Dim Kritisch As Boolean
        Dim nur_Basisversion As Boolean
    End Structure

    ''' <summary>
    ''' Registers every check with its stored flag. LeiterzuordnungPole and
    ''' LeiterzuordnungPoleEindeutig default to off. Selektivitaet is the only check registered as
    ''' not kritisch.
    ''' </summary>
    Sub New()

        Call AddPruefmethde(PRUEFUNG_Leiterzuordnung, PRUEFUNG_Leiterzuordnung, False)
        Call AddPruefmethde(PRUEFUNG_StaffelungSchutzorgane, "Staffelung der Schutzorgane", False)
        Call AddPruefmethde(PRUEFUNG_Spannungsfall, "Zulässiger Spannungsfall", False)
        Call AddPruefmethde(PRUEFUNG_Ueberstromschutz, "Überstromschutz der Kabel und Leitungen", False)
        Call AddPruefmethde(PRUEFUNG_VerbraucherVersorgung, "Ausreichende Versorgung der Verbraucher", False)
        Call AddPruefmethde(PRUEFUNG_LastenVersorgung, "Ausreichende Versorgung aller Lasten", True)
        Call AddPruefmethde(PRUEFUNG_Abschaltbedingung, "Abschaltbedingung bei Kurzschluss", True)

        Call AddPruefmethde(PRUEFUNG_LeiterzuordnungPole, "Schutzorgane: Leiterzuordnung/Pole", False, False)

        Call AddPruefmethde(PRUEFUNG_LeiterzuordnungPoleEindeutig, "Schutzorgane: Leiterzuordnung/Pole (Eindeutigkeit)", False, False)
        Call AddPruefmethde(PRUEFUNG_Selektivitaet, "Selektivität", True, True, False)
        Call AddPruefmethde(PRUEFUNG_Adernanzahl, PRUEFUNG_Adernanzahl, False)

    End Sub

    Private Sub AddPruefmethde(ByVal PruefMethode As String, ByVal Bezeichnung As String, ByVal nur_Basisversion As Boolean, Optional ByVal Pruefen_default As Boolean = True, Optional ByVal Kritisch As Boolean = True)
        Dim Pruefen As Boolean = [PruefungsParameter].Pruefen(PruefMethode, Pruefen_default)
        ' A check is on only when its stored flag is on and not both the application is the
        ' Basisversion and nur_Basisversion is True. For example, Selektivitaet gets "0" in the
        ' Basisversion even if stored as on, but keeps its stored flag otherwise. Item assignment
        ' means a name registered twice keeps the last values.
        Param.Item(PruefMethode) = IIf(Pruefen AndAlso (Not Anwendung.IstBasisversion OrElse Not nur_Basisversion), "1", "0")

        Dim a As PruefungEinstellung
        ' The display text is translated once, at registration, and not on each read.
        a.Bezeichnung = Anwendung.Translate(Bezeichnung)
        a.Kritisch = Kritisch
        a.nur_Basisversion = nur_Basisversion

        PruefungEinstellungen.Item(PruefMethode) = a
    End Sub

    ''' <summary>
    ''' Returns a fresh copy of the keys, so callers can change the list without altering Param.
    ''' </summary>
    Public ReadOnly Property PruefMethoden() As List(Of String)
        Get
            Dim Tmp As New List(Of String)
            For Each i In Param
                Tmp.Add(i.Key)
            Next
            Return Tmp
        End Get
    End Property

    ''' <summary>
    ''' Default property, so Me(name) reads a flag; unknown names read as False rather than
    ''' throwing.
    ''' </summary>
    Default Public Property Pruefen(ByVal Methode As String) As Boolean
        Get
            Dim Wert As String = Nothing
            Dim a As Boolean
            If Param.TryGetValue(Methode, Wert) Then
                a = CBool(Wert)
            Else
                a = False
            End If
            Return a
        End Get
        Set(ByVal Value As Boolean)
            ' Writes and persists only when the name is known and the value actually changes;
            ' unknown names are silently ignored.
            If Param.ContainsKey(Methode) AndAlso CBool(Param.Item(Methode)) <> Value Then
                Param.Item(Methode) = Value
                [PruefungsParameter].SetPruefen(Methode, Value)
            End If
        End Set
    End Property

    'Setzt Pruefen ohne daß es in die Ini-Datei geschrieben wird
    Public WriteOnly Property PruefenLokal(ByVal Methode As String) As Boolean
        Set(ByVal Value As Boolean)
            ' Same rule as the Pruefen setter but without PruefungsParameter.SetPruefen, so the
            ' change lasts only for this instance.
            If Param.ContainsKey(Methode) AndAlso CBool(Param.Item(Methode)) <> Value Then
                Param.Item(Methode) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unknown names count as kritisch.
    ''' </summary>
    Public ReadOnly Property Kritisch(ByVal Methode As String) As Boolean
        Get
            Dim a As PruefungEinstellung = Nothing
            If PruefungEinstellungen.TryGetValue(Methode, a) Then
                Return a.Kritisch
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unknown names give the untranslated text "unbekannt".
    ''' </summary>
    Public ReadOnly Property Bezeichnung(ByVal Methode As String) As String
        Get
            Dim a As PruefungEinstellung = Nothing
            If PruefungEinstellungen.TryGetValue(Methode, a) Then
                Return a.Bezeichnung
            Else
                Return "unbekannt"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unknown names report True.
    ''' </summary>
    Public ReadOnly Property nur_Basisversion(ByVal Methode As String) As Boolean
        Get
            Dim a As PruefungEinstellung = Nothing
            If PruefungEinstellungen.TryGetValue(Methode, a) Then
                Return a.nur_Basisversion
            Else
                Return True
            End If
        End Get
    End Property



#Region "IParam"

    ''' <summary>
    ''' Same keys as PruefMethoden, exposed through clsDef.IParam.
    ''' </summary>
    Public Overridable ReadOnly Property ParameterListe() As List(Of String) Implements clsDef.IParam.ParameterListe
        Get
            Dim Tmp As New List(Of String)
            For Each i In Param
                Tmp.Add(i.Key)
            Next
            Return Tmp
        End Get
    End Property


    ''' <summary>
    ''' Always reads 0, and the setter discards any value.
    ''' </summary>
    Public Property ParamBezugsposition() As Short Implements clsDef.IParam.ParamBezugsposition
        Get
            Return 0
        End Get
        Set(ByVal Value As Short)

        End Set
    End Property

    Public Property Parameter(ByVal Name As String) As String Implements clsDef.IParam.Parameter
        Get
            ' An unknown name throws KeyNotFoundException here, while the setter below ignores it.
            Return Param.Item(Name)
        End Get
        Set(ByVal Value As String)
            If Param.ContainsKey(Name) Then
                Param.Item(Name) = Value
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Interactive entry point: errors are shown through AppError.Message instead of being
    ''' returned. The network is redrawn only when no exception escapes to the Catch.
    ''' </summary>
    Public Function AnlagePruefen(ByVal Netz As clsNetz, ByVal Projekt As clsProjekt, ByRef PruefErgebnisse As clsPruefErgebnisse) As Boolean
        Try
            'Vorinitialisierung der Pruefung entsprechend der Parametereinstellung
            For Each i In Param
                ' PruefErgebnisse must have been built from this clsPruefParam or one with the
                ' same keys; otherwise the Typ lookup throws and the run reports False.
                PruefErgebnisse.Typ(i.Key).Pruefen = Me(i.Key)
            Next

            Netz.ButtonStatus = clsDef.enmButtonStatus.Pruefung

            Dim TMP As Boolean
            Dim e As Exception = Nothing
            TMP = Pruefung(Netz, Projekt, PruefErgebnisse, e)
            ' A returned error is shown and forces False, even if Pruefung itself returned True.
            If e IsNot Nothing Then
                AppError.Message(e, False)
                TMP = False
            End If

            ' Redraws whether the run passed or failed.
            Netz.NetzBefehle.EventNetzNeuzeichnen()
            Return TMP
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Same preparation as AnlagePruefen, but leaves ButtonStatus and drawing alone and hands any
    ''' error back through e for the caller to handle.
    ''' </summary>
    Public Function Sonderpruefung(ByVal Netz As clsNetz, ByVal Projekt As clsProjekt, ByRef PruefErgebnisse As clsPruefErgebnisse, Optional ByRef e As Exception = Nothing) As Boolean
        Try
            'Vorinitialisierung der Pruefung entsprechend der Parametereinstellung
            For Each i In Param
                PruefErgebnisse.Typ(i.Key).Pruefen = Me(i.Key)
            Next

            Return Pruefung(Netz, Projekt, PruefErgebnisse, e)
        Catch ex As Exception
            e = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the network to edit mode after a check or calculation.
    ''' </summary>
    Public Sub ResetPruefung(ByVal Netz As clsNetz)
        Netz.ButtonStatus = clsDef.enmButtonStatus.Edit
    End Sub

    ''' <summary>
    ''' Calculation only: builds a fresh result object, switches ButtonStatus to Berechnung and runs
    ''' without a project, so the Anlagenplan step is skipped.
    ''' </summary>
    Public Function Berechnung(ByVal Netz As clsNetz) As Boolean
        Try
            Dim PruefErgebnisse = New clsPruefErgebnisse(Me)
            For Each i In Param
                PruefErgebnisse.Typ(i.Key).Pruefen = Me(i.Key)
            Next

            Netz.ButtonStatus = clsDef.enmButtonStatus.Berechnung
            Dim e As Exception = Nothing
            Dim Erg As Boolean = Berechnung(Netz, PruefErgebnisse, e)
            If e IsNot Nothing Then
                AppError.Message(e, False)
                Erg = False
            End If
            Return Erg
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Public Function Berechnung(ByVal Netz As clsNetz, ByVal PruefErgebnisse As clsPruefErgebnisse, ByRef e As Exception) As Boolean
        ' Passing Nothing as the project makes PruefungBerechnung stop after clsRechnen.
        Return PruefungBerechnung(Netz, Nothing, PruefErgebnisse, e)
    End Function

    Public Sub AnalyseStromkreise(ByVal Netz As clsNetz, ByVal StartZweig As clsZweig, ByRef MessPruefProtokoll As clsMessPruefProtokoll)
        ' A new protocol replaces whatever the caller passed in; the walk starts at StartZweig
        ' rather than at the network root.
        MessPruefProtokoll = New clsMessPruefProtokoll
        Call Netz.StartRecursion(StartZweig, AddressOf MessPruefProtokoll.Analyse, 0, Nothing)
    End Sub

    Public Function Pruefung(ByVal Netz As clsNetz, ByVal Projekt As clsProjekt, ByVal PruefErgebnisse As clsPruefErgebnisse, ByRef ex As Exception) As Boolean
        Return PruefungBerechnung(Netz, Projekt, PruefErgebnisse, ex)
    End Function

    Private Function PruefungBerechnung(ByVal Netz As clsNetz, ByVal Projekt As clsProjekt, ByVal PruefErgebnisse As clsPruefErgebnisse, ByRef e As Exception) As Boolean
        Dim usedBaustromverteiler As Boolean = False
        Try
            ' Undefined objects stop the run before anything is built or transformed, so the
            ' Finally block has nothing to reverse.
            If EinigeObjekteNichtDefiniert(Netz, PruefErgebnisse, e) Then
                Return False
            End If

            Dim ok As Boolean = False

            ' The error counter is reset so that only errors from this run are counted.
            AppError.ResetErrorCounter()

            ' A new Struktur is built per run; the Finally block reads its Netz, so it must exist
            ' before the transformation starts.
            Struktur = New clsStruktur(Netz, PruefErgebnisse, True)

            ' usedBaustromverteiler becomes True only after Transformation succeeds. That way the
            ' Finally block reverses only a transformation that really happened, also when a later
            ' step throws.
            If clsBaustromverteilerTransformation.Transformation(Struktur.Netz, Struktur.Pruefmodus, e) Then
                usedBaustromverteiler = True

                'Struktur aufbauen
                ok = Netz.StartRecursion(Netz.ObjectRoot, AddressOf Struktur.On_BuildStructure, 0, PruefErgebnisse)

                If ok Then
                    Dim Rechnen As New clsRechnen

                    ok = Rechnen.Berechnung(Struktur)
                    If ok Then
                        'Prüfung
                        If Projekt IsNot Nothing Then
                            Dim Pruefen As New clsPruefen
                            ok = Pruefen.Anlagenplan(Struktur, Projekt)
                            ' Errors from the check step are collected in the results object and
                            ' copied into e here.
                            e = Struktur.PruefErgebnisse.e
                        End If
                    Else
                        e = Struktur.PruefErgebnisse.e
                    End If
                End If
            Else
                ' A failed transformation replaces any error it set with one general translated
                ' message.
                e = New Exception(Anwendung.Translate("Fehler beim Zusammenstellen der Prüfungsdaten"))
                ok = False
            End If

            ' Example: calculation and check both return True but the results hold an exception,
            ' so the result is False. If building the structure fails without setting e, the
            ' result is False with e still Nothing.
            Return ok AndAlso e Is Nothing
        Catch ex As Exception
            e = ex
            Return False
        Finally
            ' Runs after the Return statements and after the Catch alike.
            If usedBaustromverteiler Then
                clsBaustromverteilerTransformation.Ruecktransformation(Struktur.Netz, e)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True and puts the list of grey objects into e's message, marking the results with
    ''' UndefiniertFehler.
    ''' </summary>
    Private Function EinigeObjekteNichtDefiniert(ByVal Netz As clsNetz, ByVal PruefErgebnisse As clsPruefErgebnisse, ByRef e As Exception) As Boolean
        Dim s As String = GrauObjektListe(Netz)
        ' GrauObjektListe also returns Nothing when the recursion fails or throws, and the run
        ' then continues as if all objects were defined.
        If String.IsNullOrEmpty(s) Then
            Return False
        Else
            PruefErgebnisse.UndefiniertFehler = True
            Dim Msg As String = String.Format(Anwendung.Translate("Die Parameter der grau hinterlegten Objekte ({0}) sind noch nicht definiert!"), s)
            e = New Exception(Msg)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Count of undefined objects per ClassID. It is filled by GrauObjektRecursion and recreated at
    ''' each GrauObjektListe call.
    ''' </summary>
    Private _AnzahlGrauobjekte As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Callback for StartRecursion. It counts each undefined object under its ClassID, returns True
    ''' for every object and never sets Abbrechen.
    ''' </summary>
    Private Function GrauObjektRecursion(ByVal Objekt As clsObjekt, ByVal Level As Short, ByVal Param As Object, ByRef Abbrechen As Boolean) As Boolean
        If Not Objekt.IstDefiniert Then
            If _AnzahlGrauobjekte.ContainsKey(Objekt.ClassID) Then
                _AnzahlGrauobjekte(Objekt.ClassID) += 1
            Else
                _AnzahlGrauobjekte(Objekt.ClassID) = 1
            End If
        End If
        Return True
    End Function

    Public Function GrauObjektListe(ByVal Netz As clsNetz) As String
        Try
            ' Recreated here so counts from an earlier call do not carry over.
            _AnzahlGrauobjekte = New Dictionary(Of Integer, Integer)
            If Netz.StartRecursion(Netz.ObjectRoot, AddressOf GrauObjektRecursion, 0, Nothing) Then
                Dim s As String = Nothing
                For Each i In _AnzahlGrauobjekte
                    ' Each entry becomes count, "*" and the class name, joined by "; ". For
                    ' example, counts {A: 2, B: 1} give "2*<name of A>; 1*<name of B>". s stays
                    ' Nothing when nothing was counted.
                    Dim t As String = i.Value & "*" & clsETNetz.ClassBezeichnung(i.Key)
                    If s Is Nothing Then
                        s = t
                    Else
                        s = s & "; " & t
                    End If
                Next
                Return s
            Else
                Return Nothing
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
            Return Nothing
        End Try
    End Function

End Class
