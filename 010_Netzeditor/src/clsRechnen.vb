' Computes a three-phase four-conductor load flow over the network structure with a repeated
' backward/forward sweep. Berechnung stores the structure, resets its check results and seeds
' every node with a symmetric voltage set. If the conductor check passes with no node, consumer or
' earthing error, it runs StarteBerechnung. Each pass recomputes consumer currents at the present
' node voltages, sums them from the leaves towards node 0, turns branch currents into voltage
' drops and pushes voltages outwards again from node 0. Index 0 of every four-element array is the
' neutral; indices 1 to 3 are L1 to L3.
Imports SyviNor
Imports InstromKernel

Friend Class clsRechnen

    ''' <summary>
    ''' Tolerance on the largest change in voltage magnitude between two passes; below it the sweep
    ''' counts as converged.
    ''' </summary>
    Private ReadOnly GenauigkeitsGrenzeU As Double = 0.001
    Private ReadOnly MaxIterationen As Integer = 1000
    ''' <summary>
    ''' Assigned by Berechnung and read by every private method, so those may only run after
    ''' Berechnung has set it.
    ''' </summary>
    Private Struktur As clsStruktur

    ''' <summary>
    ''' Returns True after a finished calculation and also when the calculation is skipped for node,
    ''' consumer or earthing errors. Returns False for an invalid conductor definition, for
    ''' non-convergence, or for an exception, which is stored in PruefErgebnisse.Exception.
    ''' </summary>
    Public Function Berechnung(Struktur As clsStruktur) As Boolean
        'Startpunkt für die Berechnung
        Try
            Dim U0 = New Komplex(2) {}

            Me.Struktur = Struktur
            Struktur.PruefErgebnisse.Exception = Nothing
            Struktur.PruefErgebnisse.FehlerText = ""
            Struktur.PruefErgebnisse.Neuzeichnen = False

            'Spannungsvektor festlegen
            Dim ph0 As Double = Struktur.Netz.Param_Ub0
            ' Symmetric set of magnitude Param_Ub0: L1 at 0°, L2 at 240° (−120°) and L3 at 120°.
            ' With Param_Ub0 = 230, L2 becomes about −115 − j199.2.
            U0(0) = Komplex.FromKartesisch(ph0 * Math.Cos(0), ph0 * Math.Sin(0))
            U0(1) = Komplex.FromKartesisch(ph0 * Math.Cos(2 * Math.PI / 3.0 * 2), ph0 * Math.Sin(2 * Math.PI / 3.0 * 2))
            U0(2) = Komplex.FromKartesisch(ph0 * Math.Cos(2 * Math.PI / 3.0 * 1), ph0 * Math.Sin(2 * Math.PI / 3.0 * 1))
            'Leiterflag Sternpunkt klären
            Dim Leiter As clsVerschaltung.LeiterFlags = clsVerschaltung.LeiterFlags.L1 Or clsVerschaltung.LeiterFlags.L2 Or clsVerschaltung.LeiterFlags.L3

            'Knotenspanungen initialisieren
            For Each Knoten In Struktur.Knoten
                ' Every node starts with a zero neutral and the source voltages on the outer
                ' conductors, so the first pass begins from a flat profile.
                Knoten.U(0) = New Komplex
                For i As Integer = 1 To 3
                    Knoten.U(i) = U0(i - 1)
                    Knoten.Leiter = Leiter
                Next
                ' Only the first node in the list keeps the flags for all three outer conductors;
                ' every later node gets no flags.
                Leiter = 0
            Next

            'Spannungsfälle initialisieren
            For Each ZweigStruktur In Struktur.Zweige
                For i As Integer = 0 To 3
                    ZweigStruktur.dU(i) = New Komplex
                Next
            Next

            ' PRÜFUNG: BERECHNUNG NUR MIT GÜLTIGEN LEITERDEFINITION
            If Struktur.LeiterPruefen = True Then
                'LEITERDEFINITION OK
                If Struktur.PruefErgebnisse.KnotenFehler = True _
                                    Or Struktur.PruefErgebnisse.VerbraucherFehler = True _
                                    Or Struktur.PruefErgebnisse.ErdungFehler = True Then
                    'Berechnung nicht möglich wegen Verbraucherfehler
                    Struktur.PruefErgebnisse.Neuzeichnen = True
                    Return True 'Abbruch ohne Berechnung, aber ohne Fehladmeldung
                Else
                    'In Berechnung starten
                    Return StarteBerechnung()
                End If
            Else
                'LEITERDEFINTION UNGÜLTIG
                Return False 'Abbruch mit Fehladmeldung
            End If
        Catch ex As Exception
            Struktur.PruefErgebnisse.Exception = ex
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Node 0 is the feed point: it keeps its starting voltages through every pass, and the total
    ''' current leaving it ends in EinspeiseStrom. After the loop, voltages and currents are copied
    ''' into the distribution, consumer and branch objects only on convergence.
    ''' </summary>
    Private Function StarteBerechnung() As Boolean

        Try
            'Hilfvariablen deklarieren
            Dim EinspeiseStrom = New Komplex(3) {}
            Dim U0 = New Komplex(3) {}

            ' Magnitudes of all node voltages before a pass, one array per conductor, compared
            ' with the values after the pass.
            Dim RUloopy0(Struktur.Knoten.Count - 1) As Double
            Dim RUloopy1(Struktur.Knoten.Count - 1) As Double
            Dim RUloopy2(Struktur.Knoten.Count - 1) As Double
            Dim RUloopy3(Struktur.Knoten.Count - 1) As Double

            ' VERSCHLEIFE VOLTAGE FIXED CURRENT VERFAHREN
            Dim Abbruch As Boolean = False
            Dim Iterations As Long = 0
            Do Until Abbruch = True
                For i As Integer = 0 To Struktur.Knoten.Count - 1
                    RUloopy0(i) = Struktur.Knoten(i).U(0).Betrag
                    RUloopy1(i) = Struktur.Knoten(i).U(1).Betrag
                    RUloopy2(i) = Struktur.Knoten(i).U(2).Betrag
                    RUloopy3(i) = Struktur.Knoten(i).U(3).Betrag
                Next

                If KnotenLaststroeme() = False Then Return False

                'Stromberechnung -->Zweigstrom_Rekursion
                For Each ZweigStruktur In Struktur.Zweige
                    For i As Short = 0 To 3
                        ZweigStruktur.I(i) = New Komplex
                    Next
                Next
                If Zweigstrom_Rekursion(Struktur.Knoten(0), EinspeiseStrom) = False Then Return False

                'Spannungsfall 
                If Zweigspannungsfaelle() = False Then Return False

                'Spannungsberechnung
                For i As Short = 0 To 3
                    U0(i) = Struktur.Knoten(0).U(i)
                Next
                If Knotenspannung_Rekursion(Struktur.Knoten(0), U0) = False Then Return False

                'Abweichung Spannungsvektor berechnen
                Iterations += 1
                ' A run that converges on pass 1000 ends with Iterations = 1000 and is accepted.
                ' Otherwise the loop stops after pass 1001 with Iterations = 1001, which counts as
                ' non-convergence even if that pass met the tolerance.
                If Iterations > MaxIterationen Then Abbruch = True
                Dim dU As Double = 0
                ' Only magnitudes are compared, so a pure change of phase angle does not hold up
                ' convergence. For example, 229.9995 against 230.0000 gives 0.0005, below 0.001.
                For i As Integer = 0 To Struktur.Knoten.Count - 1
                    If Math.Abs(RUloopy0(i) - Struktur.Knoten(i).U(0).Betrag) > dU Then
                        dU = Math.Abs(RUloopy0(i) - Struktur.Knoten(i).U(0).Betrag)
                    End If
                    If Math.Abs(RUloopy1(i) - Struktur.Knoten(i).U(1).Betrag) > dU Then
                        dU = Math.Abs(RUloopy1(i) - Struktur.Knoten(i).U(1).Betrag)
                    End If
                    If Math.Abs(RUloopy2(i) - Struktur.Knoten(i).U(2).Betrag) > dU Then
                        dU = Math.Abs(RUloopy2(i) - Struktur.Knoten(i).U(2).Betrag)
                    End If
                    If Math.Abs(RUloopy3(i) - Struktur.Knoten(i).U(3).Betrag) > dU Then
                        dU = Math.Abs(RUloopy3(i) - Struktur.Knoten(i).U(3).Betrag)
                    End If
                Next
                'Genauigkeitsgrenze erreicht
                If dU < GenauigkeitsGrenzeU Then
                    Abbruch = True
                End If
            Loop

            ' Results are written out only when this holds; after more than MaxIterationen passes
            ' nothing is transferred.
            If Iterations <= MaxIterationen Then

                'Knotensparnnungen in  Verteilung schieben ___________________________
                For Each Knoten In Struktur.Knoten
                    For i As Short = 0 To 3
                        Knoten.Verteilung.U(i) = Knoten.U(i)
                    Next
                Next


                For Each Knoten In Struktur.Knoten
                    For i As Short = 0 To 3
                        ' A node without an incoming branch is the feed point, whose current is
                        ' the total EinspeiseStrom.
                        If Knoten.ZweigEingang IsNot Nothing Then
                            Knoten.Verteilung.I(i) = Knoten.ZweigEingang.I(i)
                        Else
                            Knoten.Verteilung.I(i) = EinspeiseStrom(i)
                        End If
                    Next
                Next


                'Lastflüsse übertragen ________________________________________________
                For Each Last In Struktur.Lasten
                    For i As Short = 0 To 3
                        ' Disconnected conductors get zero voltage for the final consumer
                        ' currents, whereas during the iteration all four node voltages are passed
                        ' on.
                        If Last.Verbunden(i) Then
                            Last.Verbraucher.U(i) = Last.Knoten.U(i)
                        Else
                            Last.Verbraucher.U(i) = New Komplex
                        End If
                        Last.Verbraucher.Berechne_Strom()
                    Next
                Next

                For Each ZweigStruktur In Struktur.Zweige
                    ' Each branch is flagged BerechnungPositiv and receives its currents, with
                    ' zero on disconnected conductors.
                    ZweigStruktur.Zweig.AddFehler(clsDef.FlagFehlerStatus.BerechnungPositiv)
                    For i As Short = 0 To 3
                        If ZweigStruktur.Verbunden(i) Then
                            ZweigStruktur.Zweig.PruefenZweig(i) = ZweigStruktur.I(i)
                        Else
                            ZweigStruktur.Zweig.PruefenZweig(i) = New Komplex
                        End If
                    Next
                Next

                Return True
            End If

            Struktur.PruefErgebnisse.FehlerText = _
                Anwendung.Translate("Keine Konvergenz der Lastflussrechnung!") & vbNewLine & _
                Anwendung.Translate("Überprüfen Sie die Leitungen/Kabel und die Belastung des Netztes.")

            Return False

        Catch ex As Exception
            Struktur.PruefErgebnisse.Exception = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each consumer gets all four voltages of its node and computes its currents, which are added
    ''' to the node's ILast. Several consumers on one node therefore sum up.
    ''' </summary>
    Private Function KnotenLaststroeme() As Boolean
        Try

            'Initialisieren
            For Each Knoten As clsStruktur.clsKnotenStruktur In Struktur.Knoten
                For ii As Short = 0 To 3
                    Knoten.ILast(ii) = New Komplex
                Next

            Next

            For Each Last As clsStruktur.clsLastStruktur In Struktur.Lasten
                'Spannung übertragen und Strom berechnen
                For i As Short = 0 To 3
                    Last.Verbraucher.U(i) = Last.Knoten.U(i)
                Next
                Last.Verbraucher.Berechne_Strom()

                For i As Short = 0 To 3
                    Last.I(i) = Last.Verbraucher.I(i)
                Next

                For i As Short = 0 To 3
                    Last.Knoten.ILast(i) += Last.I(i)
                Next
            Next

            Return True
        Catch ex As Exception
            Struktur.PruefErgebnisse.Exception = ex
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Disconnected conductors get zero drop; for a disconnected neutral this leaves the downstream
    ''' neutral at the upstream potential.
    ''' </summary>
    Private Function Zweigspannungsfaelle() As Boolean
        Try
            ''Zweigspannungsfälle bestimmen
            For Each ZweigStruktur In Struktur.Zweige
                Spannungsfall(ZweigStruktur.Z, ZweigStruktur.I, ZweigStruktur.dU)
                For i As Short = 0 To 3
                    If ZweigStruktur.Verbunden(i) = False Then ZweigStruktur.dU(i) = New Komplex
                Next
            Next

            Return True
        Catch ex As Exception
            Struktur.PruefErgebnisse.Exception = ex
            Return False
        End Try
    End Function

    Private Sub Spannungsfall(ByRef Z As Komplex(), ByRef i As Komplex(), ByRef dU As Komplex())
        'Spannungsfall  über einer Impedanz mit Strom i berechnen
        For ii As Short = 0 To 3
            dU(ii) = Z(ii) * i(ii)
        Next
    End Sub

    'Rekursive Funktion die die Strömfvom Verschlaufungspunkt ausgehend durch das Netz laufen läßt und die Spannung berechnet
    Private Function Knotenspannung_Rekursion(ByVal KnotenEingang As clsStruktur.clsKnotenStruktur, ByRef U0 As Komplex()) As Boolean
        'U0 KnotenSpannung
        'Knoten  - aktueller Knoten
        'ZweigRekursion - Einspeiseinformationen in den Knoten

        Try
            ' One array serves every outgoing branch, because the callee copies its values into
            ' its own node on entry.
            Dim UNeu As Komplex() = New Komplex(3) {}
            For ii As Short = 0 To 3
                KnotenEingang.U(ii) = U0(ii)
            Next

            ' Following each branch to its KnotenAusgang requires the branches reachable from node
            ' 0 to form a tree.
            For Each ZweigStruktur In KnotenEingang.Zweige
                'Stromverteilung und Impedanz zuordnen
                For ii As Short = 0 To 3
                    UNeu(ii) = KnotenEingang.U(ii) - ZweigStruktur.dU(ii)
                    ' A disconnected conductor takes the downstream neutral potential, which is
                    ' already computed because index 0 comes first.
                    If ZweigStruktur.Verbunden(ii) = False Then UNeu(ii) = UNeu(0)
                Next
                'rekursiver Aufruf
                If Knotenspannung_Rekursion(ZweigStruktur.KnotenAusgang, UNeu) = False Then Return False

            Next

            Return True
        Catch ex As Exception
            Struktur.PruefErgebnisse.Exception = ex
            Return False
        End Try
    End Function

    'Rekursive Funktion die die Ströme von den Vebrauchern durch das Netz zum Verschlaufungspunkt laufen läßt
    Private Function Zweigstrom_Rekursion(ByVal KnotenStruktur As clsStruktur.clsKnotenStruktur, ByRef IAddiere As Komplex()) As Boolean
        'IAddiere Kumulierender Ausgangsstrom der bereits rekurisv leitergebunden berechnet wurde

        Try


            Dim IHilf As Komplex() = New Komplex(3) {}
            For ii As Short = 0 To 3
                IHilf(ii) = New Komplex()
            Next

            For Each ZweigStruktur In KnotenStruktur.Zweige
                ' The downstream node writes its total, including its own load, straight into this
                ' branch's I. Take node 0 → A → node 1 (10 A on L1) → B → node 2 (5 A on L1): this
                ' gives B.I(1) = 5, A.I(1) = 15, and EinspeiseStrom(1) = 15 plus node 0's load.
                Zweigstrom_Rekursion(ZweigStruktur.KnotenAusgang, ZweigStruktur.I)
                For i As Short = 0 To 3
                    IHilf(i) += ZweigStruktur.I(i)
                Next
            Next

            For i As Short = 0 To 3
                IAddiere(i) = IHilf(i) + KnotenStruktur.ILast(i)
            Next

            Return True
        Catch ex As Exception
            Struktur.PruefErgebnisse.Exception = ex
            Return False

        End Try
    End Function


End Class
