Option Explicit On
Option Strict On

Imports SyviNor
Imports System.Math

Class clsStruktur


    'Definition der Klasse für die hierarchische Netzstruktur
    Public Class clsKnotenStruktur
        ''' <summary>
        ''' Nothing only for the start node.
        ''' </summary>
        Public ZweigEingang As clsZweigStruktur
        Public Zweige As New List(Of clsZweigStruktur)
        Public Lasten As New List(Of clsLastStruktur)

        Public U(3) As Komplex          'Spannung in komplexer Zeigerdarstellung in den drei Leitern und im PEN
        Public ILast(3) As Komplex      'Summe der Verbraucherströme in Iload(0) als Zeiger in komplexer Darstellung
        ''' <summary>
        ''' Written by LeiterPruefen_Rekursion. Nodes not reached by the walk keep the value 0.
        ''' </summary>
        Public Leiter As clsVerschaltung.LeiterFlags 'Zeigt an, ob der Knoten über die einzelnen Leiter und/oder PEN
        'versorgt wird.

        Public Verteilung As clsVerteilung 'Verweis auf das Verteilungsobjekt

    End Class

    Public Class clsZweigStruktur
        Public KnotenEingang As clsKnotenStruktur
        Public KnotenAusgang As clsKnotenStruktur
        Public dU(3) As Komplex         'Spannungsfall in komplexer Zeigerdarstellung in den drei Leitern und
        'im PEN.
        Public I(3) As Komplex          'Strom als Zeiger in komplexer Darstellung
        Public Z(3) As Komplex          'Impedanz des Zweiges auf jeder Phase

        Public Verbunden(3) As Boolean  'Flag, ob eine Verbindung besteht

        Public Zweig As clsZweig
    End Class


    Public Class clsLastStruktur
        Public Knoten As clsKnotenStruktur
        Public S As Komplex            'Scheinleistung
        Public I(3) As Komplex         'Stromvektor für jede Versorgungsleitung
        Public Verbunden(3) As Boolean  'Flag, ob eine Verbindung besteht

        'Für die Fehlermarkierung wird das Verbraucherobjekt benötigt.
        Public Verbraucher As clsVerbraucher
    End Class


    ''' <summary>
    ''' While the structure is built, the last entry of this list is the branch leading into the
    ''' next distribution visited.
    ''' </summary>
    Public Zweige As New List(Of clsZweigStruktur)
    Public Knoten As New List(Of clsKnotenStruktur)
    Public Lasten As New List(Of clsLastStruktur)

    Dim Z_Trafo As Komplex

    Public Netz As clsNetz

    Public PruefErgebnisse As clsPruefErgebnisse

    Public Property Pruefmodus As Boolean

    '-------------------------------------------------------
    Public Sub New(ByVal Netz As clsNetz, ByVal PruefErgebnisse As clsPruefErgebnisse, ByVal Pruefmodus As Boolean)
        Me.Netz = Netz
        Me.PruefErgebnisse = PruefErgebnisse
        Me.Pruefmodus = Pruefmodus
    End Sub

    '-------------------------------------------------
    'Purpose: Diese Hilfsfunktion sucht die Knotenstruktur zu einem Verteilungsobjekt (Datenpunkt-
    '         objekt clsVerteilung) und liefert eine Verweise auf die Knotenstruktur zurück
    'Input  : Verteilung = Verweis auf das zu suchende Verteilungsobjekt
    'Output : not found: 'Nothing', found: Verweis auf die Knotenstruktur (clsKnotenStruktur)
    '-------------------------------------------------
    Private Function Struktur_FindeKnotenStruktur(ByVal Verteilung As clsVerteilung) As clsKnotenStruktur
        ' Matches by reference identity and returns the first hit. Each lookup scans the whole
        ' list.
        For Each KnotenStruktur In Knoten
            If (KnotenStruktur.Verteilung Is Verteilung) Then
                Return KnotenStruktur
            End If
        Next
        Return Nothing
    End Function

    '-------------------------------------------------
    'Purpose: Diese Hilfsfunktion liefert zu einer Verteilungsklemme ihre Leiter- und PEN-Zuordnung.
    'Input  : Verteilung = Verteilungsobjekt
    '         Klemme = Klemmennummer
    'Output : ByRef Phasen(0 bis 3) = Boolean-Array, Verteilung(0) = not used, (1 bis 3) => sind die
    '                                Einzelphasen
    '-------------------------------------------------
    Private Sub Struktur_Phasen(ByVal Verteilung As clsVerteilung, ByVal Klemme As Short, ByRef Phasen() As Boolean)
        ' Phasen must have at least four elements, with index 0 for the PEN and 1 to 3 for L1 to
        ' L3.
        If Verteilung Is Nothing Then
            'Netzeinspeisung: Alle Leiter einschalten
            For i As Short = 0 To 3
                Phasen(i) = True
            Next
        Else
            Dim LeiterFlags As clsVerschaltung.LeiterFlags
            LeiterFlags = Verteilung.Zweig_Leiter(Klemme)
            ' For a distribution the PEN entry is always set. Only L1 to L3 depend on the
            ' terminal's conductor flags.
            Phasen(0) = True
            Phasen(1) = ((LeiterFlags And clsVerschaltung.LeiterFlags.L1) > 0)
            Phasen(2) = ((LeiterFlags And clsVerschaltung.LeiterFlags.L2) > 0)
            Phasen(3) = ((LeiterFlags And clsVerschaltung.LeiterFlags.L3) > 0)
        End If
    End Sub

    '-------------------------------------------------
    'Purpose: Callback-Methode zum Aufbau der gerichteten netzstruktur 
    '         (wird vom modDatenpunkt.Verknuepfung_Traverse() aufgerufen)
    'Input  : Objekt = Datenpunktobjekt
    '         Level = Ebene in der Datenstruktur
    '         param = Parameter
    'update : abbrechen 
    'output : True: Fortfahren, False: Abbrechen
    '-------------------------------------------------
    Public Function On_BuildStructure(ByVal Objekt As clsObjekt,
                                      ByVal Level As Integer,
                                      ByVal param As Object,
                                      ByRef abbrechen As Boolean) As Boolean
        ' The traversal must visit each distribution before the branches and consumers fed from
        ' it, and each branch directly before the distribution it leads into. Otherwise the node
        ' lookups below return Nothing or the wrong input branch is linked.
        Try

            Dim Eingangsobjekt As clsObjekt = Nothing
            Dim Klemme As Short
            If Objekt.ClassID = clsDef.enmClassID.Verteilung Then
                Dim KnotenStruktur As New clsKnotenStruktur
                With KnotenStruktur
                    .Verteilung = CType(Objekt, clsVerteilung)
                    'Der letzte Listeneintrag des Pufers ist der Zweig, welcher in diesen Knoten führt
                    If Zweige.Count > 0 Then
                        ' The branch added last is taken as the input of this node. A branch that
                        ' does not end in a distribution would be wrongly linked to the next
                        ' distribution visited.
                        .ZweigEingang = Zweige(Zweige.Count - 1)
                        Zweige(Zweige.Count - 1).KnotenAusgang = KnotenStruktur
                    Else
                        'Startknoten 
                        .ZweigEingang = Nothing
                    End If
                End With

                ' The first node added has no input branch and becomes Knoten(0), where
                ' LeiterPruefen starts its walk.
                Knoten.Add(KnotenStruktur)

            ElseIf Objekt.ClassID = clsDef.enmClassID.Verbraucher Then
                Dim Lastobjekt As New clsLastStruktur
                With Lastobjekt
                    .Verbraucher = CType(Objekt, clsVerbraucher)
                    .S = CType(Objekt, clsVerbraucher).S_ist
                    CType(Objekt, clsVerbraucher).Get_ConnectionIN(Eingangsobjekt)
                    CType(Objekt, clsVerbraucher).Get_KlemmeIN(Klemme)
                    ' If the input distribution has not been added yet, .Knoten is Nothing and the
                    ' next line throws. The exception is stored in param and the traversal is
                    ' aborted.
                    .Knoten = Struktur_FindeKnotenStruktur(CType(Eingangsobjekt, clsVerteilung))
                    .Knoten.Lasten.Add(Lastobjekt)
                    Struktur_Phasen(.Knoten.Verteilung, Klemme, .Verbunden)
                End With
                Lasten.Add(Lastobjekt)

            ElseIf Objekt.ClassID = clsDef.enmClassID.Zweig Then
                Dim Zweig As New clsZweigStruktur
                Dim R As Double() = Nothing
                Dim X As Double() = Nothing
                Dim Knotenobjekt As clsKnotenStruktur
                With Zweig
                    .Zweig = CType(Objekt, clsZweig)
                    CType(Objekt, clsZweig).PruefenZweig.Get_Impedanzen(R, X)
                    For i As Short = 0 To 3
                        ' R and X must each hold at least four entries (index 0 to 3). The branch
                        ' current is reset to zero here.
                        .Z(i) = Komplex.FromKartesisch(R(i), X(i))
                        .I(i) = New Komplex
                    Next

                    CType(Objekt, clsZweig).Get_ConnectionIN(Eingangsobjekt)
                    CType(Objekt, clsZweig).Get_KlemmeIN(Klemme)

                    ' Knotenobjekt is Nothing when the input distribution is unknown. The Add
                    ' below then throws and ends the build through the Catch.
                    Knotenobjekt = Struktur_FindeKnotenStruktur(CType(Eingangsobjekt, clsVerteilung))
                    'Referenz des Zweiges in die Knotenliste eintragen (kein tiefes Kopieren)
                    Knotenobjekt.Zweige.Add(Zweig)

                    'Referenzeintrag des Knotenobjektes in den Zweig  (kein tiefes Kopieren)
                    .KnotenEingang = Knotenobjekt

                    'Variable .Verbunden(i) initialisieren
                    'Bestimmt, ob und auf welcher Phase eine Verbindung besteht
                    'Für die Phasen, die über den Knoten erreichbar sind: .Verbunden(i)=True
                    'PEN wird als Phase interpretiert: enmPhasen(1)=L1, (2)=L2, (3)=L3, (0)=PEN

                    'Verteilungszuweisungen in den Zweigen
                    Struktur_Phasen(Knotenobjekt.Verteilung, Klemme, .Verbunden)

                End With

                Zweige.Add(Zweig)
                'The callback methode On_BuildStructure has been finished successfully
            End If
            Return True
        Catch ex As Exception
            ' param must be the clsPruefErgebnisse instance, or this cast throws inside the
            ' handler.
            CType(param, clsPruefErgebnisse).e = ex
            abbrechen = True
            Return False
        End Try

    End Function

    '-----------------------------------------------------
    'Purpose: Diese Methode prüft, ob die Leiterzuordnung korrekt ist.
    'Voraussetzung: Vor dem Aufruf dieser Methode muss die Netzstruktur erfolgreich aufgebaut worden
    '               sein (Struktur_BuildStructure().
    'Output : False: Methode nicht erfolgreich durchlaufen, True: Methode erfolgreich ausgeführt
    '-----------------------------------------------------
    Public Function LeiterPruefen() As Boolean
        Try
            Dim Leiter As clsVerschaltung.LeiterFlags
            Dim PEN_vor As Short
            Dim PEN As Short
            Dim PEN_ok As Boolean
            Dim Verteilung As clsVerteilung
            Dim Eingangsobjekt As clsObjekt = Nothing

            'Leiterflags initialisieren    
            Leiter = clsVerschaltung.LeiterFlags.L1 Or clsVerschaltung.LeiterFlags.L2 Or clsVerschaltung.LeiterFlags.L3
            'Initialisierung der Fehlerflags
            PruefErgebnisse.KnotenFehler = False
            PruefErgebnisse.UndefiniertFehler = False
            PruefErgebnisse.VerbraucherFehler = False
            PruefErgebnisse.ErdungFehler = False

            ' The start node has no upstream switch, so PEN_vor is -1, which no PEN_Pruefen case
            ' matches. -1 equals True in VB, so the walk starts as correct with L1, L2 and L3
            ' available. If no node was built, Knoten(0) throws and the method returns False.
            PEN_vor = -1


            'Prüfung der Datenstruktur, beginnend vom Startknoten über alle Zweige und Knoten
            'Startknoten = 0
            If (LeiterPruefen_Rekursion(Knoten(0), Leiter, PEN_vor, -1) = False) Then Return False

            'Alle Verbraucher durchlaufen und Leiter an der Verteilungsklemme vergleichen

            For Each LastStruktur In Lasten
                ' This loop needs the conductor sets that the walk above wrote into each node's
                ' Leiter. Here PEN_vor holds the consumer's own PEN setting, not an upstream one.
                PEN_vor = CShort(LastStruktur.Verbraucher.Verschaltung.Param_PEN)
                Leiter = LastStruktur.Verbraucher.Verschaltung.Param_Leiter

                'Fehlerflag nach jedem Pruefzyklus reseten (um Fehlerflags für die Folgeprüfung zurückzusetzen)
                If (LastStruktur.Verbraucher.Status = clsDef.enmObjektStatus.Undefiniert) Then
                    ' Undefined consumers are only counted. Their status stays unchanged and no
                    ' further check is made.
                    PruefErgebnisse.UndefiniertFehler = True
                    Continue For
                End If

                ' With the conductor check switched off, consumers are only reset and never
                ' flagged.
                If (PruefErgebnisse.Typ("Leiterzuordnung").Pruefen = False) Then
                    'Wenn die Prüfung der Leiterzuordnung nicht durchgeführt werden soll, dann 
                    'werden die Statussymbole zurücgesetzt und die weiteren Abfragen über-
                    'sprungen.
                    LastStruktur.Verbraucher.ResetStatus()
                    Continue For
                End If

                ' PEN_ok records the conductor comparison between node and consumer, not the PEN
                ' result.
                PEN_ok = True

                'Leiterzuordnung auf korrespondierende Leiter prüfen
                If (clsVerschaltung.IstVerschaltung_ok(LastStruktur.Knoten.Leiter, Leiter) = False) Then
                    PEN_ok = False
                End If

                'Abfrage der Verteilung, welcher die Last zugeordnet ist
                Verteilung = LastStruktur.Knoten.Verteilung


                'Eingang zur Verteilung zurückverfolgen und die PEN-Zuordnungen abfragen            
                If (Verteilung.Get_ConnectionIN(Eingangsobjekt)) Then

                    ' A distribution without an input connection is skipped, so its consumers get
                    ' neither error flags nor a reset. An input of any other type throws and
                    ' aborts the whole check with False.
                    If (TypeOf (Eingangsobjekt) Is clsZweig) Then
                        PEN = CShort(CType(Eingangsobjekt, clsZweig).Verschaltung.Param_PEN)
                    ElseIf (TypeOf (Eingangsobjekt) Is clsNetzeinspeisung) Then
                        PEN = CShort(CType(Eingangsobjekt, clsNetzeinspeisung).Verschaltung.Param_PEN)
                    Else
                        Throw New ArgumentException("Ungültiger Objekttyp einer Verteilung")
                    End If

                    'Variable PEN_ok prüfen
                    Dim PEN_Ok_neu = PEN_Pruefen(PEN, PEN_vor)

                    'Fehleranalyse: Wenn Leiterzuordnung fehlerhaft, dann FehlerFlag für Datenobjekt 
                    'Verbraucher und Verteilung (via clsObjekt.AddFehler(clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung)) 
                    With LastStruktur.Verbraucher
                        ' PEN_Ok_neu was computed with the input's setting in the upstream
                        ' position and the consumer's setting as the downstream one.
                        If (PEN_ok = False) Then
                            .AddFehler(clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung)
                            Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung)
                            PruefErgebnisse.VerbraucherFehler = True
                        End If

                        If (PEN_Ok_neu = False) Then
                            .AddFehler(clsDef.FlagFehlerStatus.Fehler_Erdung)
                            PruefErgebnisse.ErdungFehler = True
                        End If

                        'Wenn der Verbraucher weder Leiterzuordnungs- noch Erdungsfehler enthält, 
                        'dann wird der Statuseintrag Keine_Pruefung gelöscht
                        If (.Status = clsDef.enmObjektStatus.Keine_Pruefung) Then
                            .ResetStatus()
                        End If
                    End With

                End If
            Next
            Return True
        Catch ex As Exception
            PruefErgebnisse.e = ex
            Return False
        End Try
    End Function

    '-------------------------------------------------------------
    'Purpose: Diese rekursive Methode prüft die Leiterzuordnung im Netz 
    'Input  : KnotenEingang = Startknoten
    '         Leiter_Init = Leiterflag zur Initialisierung des Prüfbeginns
    '         PEN_vor = PEN Verschaltung des Eingangsknotens (vor der Verbindung mit dem
    '           Zweig bzw. der Leitung.
    'Input/Output : Zuordnung_Ok_alt 
    '            -1: True; korrekte Zuordnung
    '             0: False; inkorrekte Zuordnung
    '             Bei Zweigeingang und -ausgang werden bei der Prüfung die Ergebnisse in 
    '             Zuordnung_ok vom Zweig berücksichtigt
    'Output : True: erfolgreich, False: Fehlermeldung in PruefErgebnisse
    '-------------------------------------------------------------
    Private Function LeiterPruefen_Rekursion(ByVal KnotenEingang As clsKnotenStruktur, _
                                  ByRef Leiter_Init As clsVerschaltung.LeiterFlags, _
                                  ByVal PEN_vor As Short, _
                                  ByRef Zuordnung_Ok_alt As Short) As Boolean
        ' Walks the tree depth first from KnotenEingang. It writes the node's conductor set and
        ' flags the distribution when the path into it was wrong. Zuordnung_Ok_alt uses VB Boolean
        ' values: -1 = correct, 0 = wrong.
        Try
            Dim KnotenAusgang As clsKnotenStruktur = Nothing
            Dim Leiter As clsVerschaltung.LeiterFlags
            Dim Ok As Boolean


            'Datenstruktur initialisieren
            KnotenEingang.Leiter = Leiter_Init

            'Variable Zuordnung_Ok (vorheriger Wert und die Eingangsbedingung Zuordnung_Ok_alt dieses Zweiges) 
            'und im Zweig Aktion: Fehlerdokumentation (.AddFehler(clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung))


            'Verwendung von Zuordnung_Ok_alt als Input/Output Parameter

            With KnotenEingang.Verteilung

                ' The status is kept when it is Fehler, so an error set earlier on this
                ' distribution is not cleared here.
                If (Zuordnung_Ok_alt = 0) AndAlso (PruefErgebnisse.Typ("Leiterzuordnung").Pruefen) Then
                    ' Prüfung der Leiterzuordnung
                    'Speicherung der Fehlerflags im Datenobjekt (Neusetzen bei jeder Prüfung)
                    .AddFehler(clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung)
                Else
                    'Keine Prüfung der Leiterzuordnung
                    If (.Status <> clsDef.enmObjektStatus.Fehler) Then .ResetStatus()

                End If

            End With



            'Fehler auf alle Fälle für Verteilung und den Verbraucher löschen (keine Löschung bei Zweig)
            'Löschung der Leiterzuordnung ist nicht sinnvoll, da bereits ausgewertet im Verbraucher

            Dim Hilfs_Zuordnung_Ok As Boolean = True
            Dim Weiter_Zuordnung_Ok As Boolean = True
            'Index für den Zweigausgang
            Dim Ausgang As Short
            ' For each branch, its output node is descended into with the branch's conductor set
            ' and PEN setting. The child starts as wrong (0) when this branch or any branch above
            ' it was wrong, so one error marks the whole subtree below. With the check disabled,
            ' Leiter and Ausgang are not written and keep their previous values. A failing branch
            ' check returns at once, and later branches are then not visited.
            For Each ZweigStruktur In KnotenEingang.Zweige
                'rekursiver Aufruf der Methode LeiterPruefen_Rekursion(). Der Rückgabewert enthält die Information, ob
                'die Prüfung erfolgreich durchgeführt wurde. Der Rekursionsaufruf wird in der Abfrage nach Then-Klausel
                'ausgeführt.
                'Funktion Aufruf: Vorgabe allgemeiner Verknüpfung_...() Funktion
                'Init_Leiter = Leiter vom letzten Knoten
                If (LeiterZweig_Pruefen(ZweigStruktur, KnotenAusgang, Leiter_Init, Leiter, _
                                         PEN_vor, Ausgang, (Zuordnung_Ok_alt <> 0), Ok) = False) Then Return False

                'Wenn einer der Abzweige fehlerhaft ist, ist die Prüfung im Knoten fehlerhaft (Ok = False)
                If (Ok = False) Then Hilfs_Zuordnung_Ok = False

                ''An den Knoten wurden keine Fehler gefunden. Die Leiterzuordnung ist in Ordnung nur, wenn
                ''die Prüfung an allen bisherigen Zweigen (Weiter_Zuordnung_Ok(vor Prüfung = True) erfolgreich 
                ''war und die Prüfung im Knoten ebenfalls erfolgreich durchgeführt wurde (Ok = True).
                Weiter_Zuordnung_Ok = Weiter_Zuordnung_Ok And LeiterPruefen_Rekursion(KnotenAusgang, Leiter, Ausgang, _
                                 CShort(Ok And (Zuordnung_Ok_alt <> 0)))
            Next


            'Leiterzuordnung andauernd prüfen, ob Zweigverzweigungen inkorrekt sind.
            If (Hilfs_Zuordnung_Ok = False) Then KnotenEingang.Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung)

            ' The non-short-circuit And above makes every subtree get walked even after a failure.
            ' The result only tells whether the walk ran without an exception. Wrong assignments
            ' are reported through the status flags.
            Return Weiter_Zuordnung_Ok
        Catch ex As Exception
            PruefErgebnisse.e = ex
            Return False
        End Try


    End Function
    '-------------------------------------------------
    'Purpose: Diese Hilfsfunktion prüft, ob das Datenpunktobjekt prüfbar ist
    '         (Siehe Status von clsDef.enmObjektStatus)
    'input  : Objekt = Datenpunktobjekt 
    'output : Nicht prüfbar: True, prüfbar: False
    '-------------------------------------------------
    Private Function PruefungNichtMoeglich(ByVal Objekt As clsObjekt) As Boolean
        Return Objekt.Status = clsDef.enmObjektStatus.Undefiniert

    End Function


    '------------------------------------------------------------------------
    'Purpose  : Diese rekursive Methode prüft die Leiterzuordnung in einem Zweig.
    '         Dies kann eine Leitung oder ein Transformator sein
    '1) Bereitstellung, welcher Pen-Eingang am Ausgang verwendet werden darf
    '2) Prüfung, ob ok
    '3) Liefert die Leiterauswahl für den Ausgang
    'Input  : ZweigStruktur = Zweigstruktur 
    '         Leiter_Init = Leiterflags des Herkunftsknotens
    '         PEN_vor = PEN_Ank des vorgelagerten Schaltgerätes
    '         Zuordnung_Ok_alt = Flag, ob der Leiter am Eingang des Knotens korrekt zugeordnet
    '                            war (ObjektStatus: True = Zuordnung_ok, False = falsch)
    'Output : True: erfolgreich, False: Fehlermeldung in PruefErgebnisse
    '         KnotenAusgang = ZweigStruktur.KnotenAusgang
    '         Leiter = enmLeiterSet-Flags des Ausgangsknotens
    '         Zuordnung_Ok: True = Zuordnung ok, False = falsch
    '         PEN = 0 bis 2 = PEN,Weiterverwendung = PEN
    '                       1 = L1, Weiterverwendung = L1
    '                       2 = L2, Weiterverwendung = L2
    '                       3 = L3, Weiterverwendung = L3
    '                      -1 = Zuordnung_ok = false
    '------------------------------------------------------------------------
    Private Function LeiterZweig_Pruefen(ByVal ZweigStruktur As clsZweigStruktur,
                                          ByRef KnotenAusgang As clsKnotenStruktur,
                           ByRef Leiter_Init As clsVerschaltung.LeiterFlags,
                           ByRef Leiter As clsVerschaltung.LeiterFlags,
                           ByVal PEN_vor As Short,
                           ByRef PEN As Short,
                           ByVal Zuordnung_Ok_alt As Boolean,
                           ByRef Zuordnung_Ok As Boolean) As Boolean
        ' Checks one branch and the objects on it against the incoming conductor set and PEN
        ' setting. It outputs the branch's conductor set and PEN setting for the next node.
        Try


            Dim Objekt As clsObjekt
            Dim PEN_Ok As Boolean

            'Fehlerflag nach jedem Pruefzyklus reseten (um Fehlerflags für die Folgeprüfung zurückzusetzen)
            If (ZweigStruktur.Zweig.Status = clsDef.enmObjektStatus.Undefiniert) Then
                ' An undefined branch only raises UndefiniertFehler. Unlike an undefined consumer,
                ' it is still checked below.
                PruefErgebnisse.UndefiniertFehler = True
            Else
                ZweigStruktur.Zweig.ResetStatus()
            End If

            'Fehleranalyse: Wenn Leiterzuordnung oder PEN-Verschaltung fehlerhaft, dann Fehlerdokumentation für 
            'Array PruefErgebnisse.Fehlercode(enmObjektTyp) und Datenobjekt (via clsObjekt.AddFehler(clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung))

            Zuordnung_Ok = True
            ' With the check disabled, Zuordnung_Ok stays True and PEN and Leiter are not written.
            If (PruefErgebnisse.Typ("Leiterzuordnung").Pruefen = True) Then
                'Prüfung Pen-Leiter-Zuordnung am Zweigeingang
                PEN = CShort(ZweigStruktur.Zweig.Verschaltung.Param_PEN)
                ' The output set is the intersection with the incoming set. For example, incoming
                ' L1|L2|L3 with branch L1|L2 gives L1|L2, and incoming L1 with branch L2 gives no
                ' conductor.
                Leiter = ZweigStruktur.Zweig.Verschaltung.Param_Leiter

                'Prüfung Leiter-Leiter-Zuordnung am Zweigeingang (init Leiter <=> Zweigleiter)
                If (clsVerschaltung.IstVerschaltung_ok(Leiter_Init, Leiter) = False) Then
                    Zuordnung_Ok = False
                End If

                'neuen Leiter für den Zweigausgang bestimmen
                Leiter = Leiter And Leiter_Init

                'Prüfung Pen-Verschaltung des Zweiges (PEN_vor <=> Zweig-PEN)
                'ob einer der PEN-Leiter am Zweigeingang verwendet wird (TN-System)
                PEN_Ok = PEN_Pruefen(PEN_vor, PEN)

                'Fehleranalyse: Wenn Leiterzuordnung oder PEN-Verschaltung fehlerhaft, dann Fehlerdokumentation für 
                'Array PruefErgebnisse.Fehlercode(enmObjektTyp) und Datenobjekt (via clsObjekt.AddFehler(clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung))
                With ZweigStruktur.Zweig
                    ' The branch is flagged for its own mismatch and also when the path into it
                    ' was already wrong.
                    If (Zuordnung_Ok = False) OrElse (Zuordnung_Ok_alt = False) Then .AddFehler(clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung)
                    If (PEN_Ok = False) Then .AddFehler(clsDef.FlagFehlerStatus.Fehler_Erdung)

                    'Wenn der Verbraucher weder Leiterzuordnungs- noch Erdungsfehler enthält, 
                    'dann kann der Statuseintrag Keine_Pruefung gelöscht werden
                    If (.Status = clsDef.enmObjektStatus.Keine_Pruefung) Then .ResetStatus()
                End With

            End If

            '-------------------------
            'Einspeisung an Datenpunktobjekten des Zweiges (Strom, Leistung)
            With ZweigStruktur.Zweig
                ' Objects are numbered from 1. Undefined ones are skipped and keep their status.
                For i As Short = 1 To .AnzahlObjekte
                    Objekt = .Objekt(i)
                    'Fehlerflag nach jedem Pruefzyklus reseten (um Fehlerflags für die Folgeprüfung zurückzusetzen)
                    If PruefungNichtMoeglich(Objekt) Then
                        PruefErgebnisse.UndefiniertFehler = True
                        Continue For
                    End If

                    If (PruefErgebnisse.Typ("Leiterzuordnung").Pruefen = True) Then

                        With Objekt
                            If (Zuordnung_Ok = False) OrElse (Zuordnung_Ok_alt = False) Then
                                ' KnotenFehler is set only here, from the objects of a branch.
                                PruefErgebnisse.KnotenFehler = True
                                .AddFehler(clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung)
                            End If

                            If (PEN_Ok = False) Then
                                PruefErgebnisse.ErdungFehler = True
                                .AddFehler(clsDef.FlagFehlerStatus.Fehler_Erdung)
                            End If
                            'Wenn das Datenpunktobjekt weder Leiterzuordnungs- noch Erdungsfehler enthält, 
                            'dann wird der Statuseintrag Keine_Pruefung gelöscht
                            If (.Status = clsDef.enmObjektStatus.Keine_Pruefung) Then
                                .ResetStatus()
                            End If
                        End With
                    Else
                        ' With the conductor check switched off, branch objects are only reset.
                        Objekt.ResetStatus()
                    End If
                Next
            End With

            ' KnotenAusgang is Nothing when no distribution followed this branch. The nested call
            ' in LeiterPruefen_Rekursion then fails and returns False.
            KnotenAusgang = ZweigStruktur.KnotenAusgang
            Return True
        Catch ex As Exception
            PruefErgebnisse.e = ex
            Return False
        End Try

    End Function


    '-------------------------------------------------
    'Purpose: Diese Hilfsfunktion prüft, ob ein Pen-durchgeschleift wird.
    'Input  : PEN_vor
    '         PEN
    'Output : korrekte Schlateinstellung von PEN_vor: True
    '         Verteilung kann durch PEN versorgt werden: True
    '         nicht korrekt: False
    '-------------------------------------------------
    Private Function PEN_Pruefen(ByVal PEN_vor As Short, ByVal PEN As Short) As Boolean
        ' Rules: an upstream value of 0 allows 0 or 1, and 1 allows only 1. Any other upstream
        ' value, including the start value -1, allows everything. In TT networks a downstream
        ' value of 2 is never allowed.
        Dim PEN_Ok As Boolean = True

        ' The comparison is exact and case-sensitive. Every other network system value uses the
        ' rules in the Else branch.
        If (Netz.Param_NetzSystem = "TT") Then
            'TT-System => PEN unzulässig
            If (PEN = 2) Then
                'PEN-Eingang nicht zulässig
                PEN_Ok = False
            ElseIf (PEN_vor = 0) Then
                'PEN eingeschaltet
                PEN_Ok = (PEN = 0 Or PEN = 1)
            ElseIf (PEN_vor = 1) Then
                'nur L1
                PEN_Ok = (PEN = 1)
            End If
        Else
            Select Case PEN_vor
                Case 2
                    'nur L3
                    PEN_Ok = True
                Case 0
                    'PEN eingeschaltet
                    PEN_Ok = (PEN = 0 Or PEN = 1)
                Case 1
                    'nur L1
                    PEN_Ok = (PEN = 1)
            End Select
        End If

        Return PEN_Ok
    End Function

End Class
