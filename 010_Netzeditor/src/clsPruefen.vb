' Checks an electrical installation plan held in a clsStruktur. Anlagenplan stores the structure
' in the Struktur field, resets the per-check results in PruefErgebnisse.Typ, verifies the
' conductor assignment, and then runs each enabled check in a fixed order, AND-ing their return
' values. The checks walk a graph of distributions (clsVerteilung) and branches (clsZweig), mostly
' upward from a node through Get_ConnectionIN until the network feed. Along the way they write
' intermediate values into PruefenVerteilung or PruefenZweig and mark faulty objects with
' AddFehler. Order matters: protective-device grading writes Strombegrenzung_out, which the
' voltage-drop check reads, and the final-circuit markings, socket markings and short-circuit
' currents feed the TN and TT disconnection checks. A False return means a check was aborted,
' usually with the exception stored in PruefErgebnisse.e; findings go to the ok flag of the
' matching Typ entry.
Option Explicit On

Imports InstromKernel
Imports SyviNor

Friend Class clsPruefen

  ''' <summary>
  ''' Structure under test, assigned at the start of Anlagenplan; every private check reads it, so
  ''' they must not run before Anlagenplan has set it.
  ''' </summary>
  Private Struktur As clsStruktur

#Region "Konstanten"
  ''' <summary>
  ''' Scales the squared voltage when the source impedance of an "MS" feed is computed in
  ''' KurzschlussstromImpedanzen.
  ''' </summary>
  Private Const QFaktor As Double = 1.1R
  ''' <summary>
  ''' Multiplies the minimum single-pole short-circuit current and derives the zero-sequence
  ''' reactances X0Q (for an "NS" feed) and X0T (for an "MS" feed) from XQ and XT.
  ''' </summary>
  Private Const IkMinFaktor As Double = 0.95R
  ''' <summary>
  ''' Factor for maximum currents and for the "NS" source reactance when Param_Un is at most 400;
  ''' for example Un = 400 uses 1.05 and Un = 690 uses IkMaxFaktor_Ueber400.
  ''' </summary>
  Private Const IkMaxFaktor_Bis400 As Double = 1.05R
  Private Const IkMaxFaktor_Ueber400 As Double = 1.1R

#End Region


#Region "PruefVariable"
  'Prüfergebnisse
  'Anlagenprüfung
  Private Meldung_Ueberstrom_ok_Verbraucher As Boolean = False

  ''' <summary>
  ''' Puts an object back to status Keine_Pruefung with no error flags and reports success with
  ''' True; Level and param are not read.
  ''' </summary>
  Private Function StatusSetzen_keine_Pruefung(ByVal Objekt As clsObjekt, _
                                    ByVal Level As Int16, _
                                    ByVal param As Object) As Boolean
    Objekt.Status = clsDef.enmObjektStatus.Keine_Pruefung
    Objekt.FehlerStatus = clsDef.FlagFehlerStatus.kein
    Return True
  End Function

#End Region

#Region "Plan Pruefen"

#Region "Anlagenprüfen"
  '''prüft Anlagenplan 
  '''Überstromschutz, Spannungsfall, Kurzschlussschutz,

  Public Function Anlagenplan(ByVal Struktur As clsStruktur, ByVal Projekt As clsProjekt) As Boolean


    ' Any exception escaping the sequence is kept in PruefErgebnisse.e and returns False. Checks
    ' that catch their own exception return False, which is AND-ed into ok without stopping later
    ' checks; only a failing short-circuit calculation returns early.
    Try

      Dim PruefErgebnisse As clsPruefErgebnisse

      ' The parameter has the same name as the field, so inside this method Struktur refers to the
      ' parameter; this line makes the same object visible to the private checks.
      Me.Struktur = Struktur

      ' Clears an exception left by an earlier run. Selektivitaet and StaffelungSchutzorgane
      ' return success only while e is Nothing, so a stale value would make them fail.
      Struktur.PruefErgebnisse.e = Nothing

      Dim ok As Boolean
      Dim TN_ok As Boolean

      PruefErgebnisse = Struktur.PruefErgebnisse

      '''Prüfungen
      '''ok=Fehler in ?  
      For Each Pruefung As KeyValuePair(Of String, clsPruefErgebnisse.clsPruefung) In PruefErgebnisse.Typ
        ' Every check type starts as passed and unchecked. Most checks below only ever set ok to
        ' False, so a finding from a previous run cannot carry over.
        With Pruefung.Value
          .ok = True
          .Geprueft = False
        End With
      Next

      ' Runs before any check so that the statuses and error flags set below start from the reset
      ' state.
      Struktur.Netz.SetStatusKeinePruefung()

      ' If the conductor check fails, the plan check ends here with False and every Geprueft flag
      ' stays False.
      If Not Struktur.LeiterPruefen() Then Return False

      ' Undefined object parameters stop the check with a message before any test runs.
      If PruefErgebnisse.UndefiniertFehler Then
        PruefErgebnisse.FehlerText = Anwendung.Translate("Die Parameter der grau hinterlegten Objekte sind noch nicht definiert!")
        Return False
      End If

      ok = True

      PruefErgebnisse.Typ("Leiterzuordnung").Geprueft = True
      ' Any of the three connection errors fails the conductor assignment, shows the combined
      ' message and clears Geprueft for the enabled checks. Because the block at 95 requires this
      ' entry to be ok, no further check runs, yet ok remains True, so the method returns True and
      ' the failure is visible only in Typ("Leiterzuordnung").ok.
      If PruefErgebnisse.KnotenFehler Or PruefErgebnisse.VerbraucherFehler Or PruefErgebnisse.ErdungFehler Then
        PruefErgebnisse.Typ("Leiterzuordnung").ok = False
        Meldungen_Anschlussfehler()
        For Each Pruefung As KeyValuePair(Of String, clsPruefErgebnisse.clsPruefung) In PruefErgebnisse.Typ
          If Pruefung.Value.Pruefen Then
            Pruefung.Value.Geprueft = False
          End If
        Next
      Else
        PruefErgebnisse.Typ("Leiterzuordnung").ok = True
      End If

      ' Distribution results are reset for every node, even when the checks below are skipped, so
      ' no values from a previous run remain.
      For Each KnotenStruktur In Struktur.Knoten
        'Rücksetzen Verteiler Ergebnisse
        KnotenStruktur.Verteilung.PruefenVerteilung.ResetErgebnisse()
      Next

      If PruefErgebnisse.Typ("Leiterzuordnung").ok Then

        ' Grading runs first because it writes Strombegrenzung_out, which SpannungsFallPruefen
        ' reads. If grading finds an error, the voltage-drop check is switched off by clearing its
        ' Pruefen flag, so the next block then runs only if the overcurrent check is enabled.
        If PruefErgebnisse.Typ("StaffelungSchutzorgane").Pruefen Then
          PruefErgebnisse.Typ("StaffelungSchutzorgane").Geprueft = True
          ok = ok And StaffelungSchutzorganePruefen()
          If Not PruefErgebnisse.Typ("StaffelungSchutzorgane").ok Then
            PruefErgebnisse.Typ("Spannungsfall").Pruefen = False
            PruefErgebnisse.Typ("Spannungsfall").Geprueft = False
          End If
        End If

        ' A single pass of SpannungsFallPruefen serves both checks; inside it, each part is gated
        ' by its own Pruefen flag, yet both entries are marked as checked here.
        If PruefErgebnisse.Typ("Spannungsfall").Pruefen Or _
           PruefErgebnisse.Typ("Ueberstromschutz").Pruefen Then
          PruefErgebnisse.Typ("Spannungsfall").Geprueft = True
          PruefErgebnisse.Typ("Ueberstromschutz").Geprueft = True
          ok = ok And SpannungsFallPruefen()
        End If

        If PruefErgebnisse.Typ("VerbraucherVersorgung").Pruefen Then
          PruefErgebnisse.Typ("VerbraucherVersorgung").Geprueft = True
          ok = ok And VerbraucherPruefen()
        End If

        If PruefErgebnisse.Typ("LastenVersorgung").Pruefen Then
          PruefErgebnisse.Typ("LastenVersorgung").Geprueft = True
          ok = ok And VerbraucherLastbedingungPruefen()
        End If

        'Kurzschlussschutz?
        If Not Anwendung.IstBasisversion Then
          ' Short-circuit currents are computed whenever this block runs, even if the
          ' disconnection check is disabled. If the calculation fails (for example missing feed
          ' parameters, which sets FehlerText), the whole plan check returns False. The
          ' final-circuit and socket markings must be set before the TN/TT passes, which read
          ' Endstromkreis and Steckdose; if either marking step returns False, the disconnection
          ' check is skipped and ok is left unchanged.
          If KurzschlussstromBerechnen() Then
            If PruefErgebnisse.Typ("Abschaltbedingung").Pruefen Then
              PruefErgebnisse.Typ("Abschaltbedingung").Geprueft = True
              If SetzeEndstromkreise() Then
                If SetzeSteckdosen() Then
                  ' In a TT network under VDE_2007_06, the TT pass runs without judging nodes and
                  ' only stores R_PE and Ausloesestrom_min. The TN pass then reads those values
                  ' for its 50 V test with TT_KSVDE_2006 = True, and because VDE_2007_06 is not
                  ' VDE_2008_06 it uses TN_Kurzschlussschutz_VDE_neu. Otherwise the TT pass judges
                  ' the 50 V condition itself.
                  If Struktur.Netz.Param_NetzSystem = "TT" Then
                    If Projekt.Anlage.VDE_100 = clsAnlage.enmVDE_100.VDE_2007_06 Then
                      TN_ok = TT_Kurzschlussschutz_Instrom(False)
                      If TN_ok Then
                        TN_ok = TN_ok And TN_Kurzschlussschutz_Instrom(Projekt.Anlage.VDE_100, True)
                      End If
                    Else
                      TN_ok = TT_Kurzschlussschutz_Instrom(True)
                    End If
                  Else
                    ' Non-TT networks run only the TN pass, without the TT-specific touch-voltage
                    ' test.
                    TN_ok = TN_Kurzschlussschutz_Instrom(Projekt.Anlage.VDE_100, False)
                  End If
                  ok = ok And TN_ok
                End If
              End If
            End If
          Else
            Return False
          End If
        End If

        If PruefErgebnisse.Typ("LeiterzuordnungPole").Pruefen Then
          PruefErgebnisse.Typ("LeiterzuordnungPole").Geprueft = True
          ok = ok And VerschaltungSchutzorgane()
        End If

        If PruefErgebnisse.Typ("LeiterzuordnungPoleEindeutig").Pruefen Then
          PruefErgebnisse.Typ("LeiterzuordnungPoleEindeutig").Geprueft = True
          ok = ok And VerschaltungSchutzorganeEindeutigkeit()
        End If

        If PruefErgebnisse.Typ("Adernanzahl").Pruefen Then
          PruefErgebnisse.Typ("Adernanzahl").Geprueft = True
          ok = ok And AdernAnzahlPruefen()
        End If

        If PruefErgebnisse.Typ("Selektivitaet").Pruefen Then
          PruefErgebnisse.Typ("Selektivitaet").Geprueft = True
          ok = ok And SelektivitaetPruefen()
        End If

      End If

      ' The redraw request is set even when the checks were skipped; setting the local variable to
      ' Nothing leaves the shared results object in place.
      PruefErgebnisse.Neuzeichnen = True
      PruefErgebnisse = Nothing

      Return ok

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function


#Region "Anschlussfehler"

  ''' <summary>
  ''' Builds one message from up to three translated error texts and shows it. Blank-line separators
  ''' go only between blocks: with node and earthing errors, the text is block one, two line breaks,
  ''' then block three.
  ''' </summary>
  Private Sub Meldungen_Anschlussfehler()

    With Struktur.PruefErgebnisse
      ' Started empty so only errors of this run are shown and the first block gets no leading
      ' separator.
      .FehlerText = ""
      If .KnotenFehler Then
        If Not String.IsNullOrEmpty(.FehlerText) Then .FehlerText &= vbCrLf & vbCrLf
        .FehlerText &= Anwendung.Translate("1252") & vbCrLf
        .FehlerText &= Anwendung.Translate("Prüfen Sie den Anschluss der Leiter!")
      End If
      If .VerbraucherFehler Then
        If Not String.IsNullOrEmpty(.FehlerText) Then .FehlerText &= vbCrLf & vbCrLf
        .FehlerText &= Anwendung.Translate("1254") & vbCrLf
        .FehlerText &= Anwendung.Translate("Prüfen Sie den Anschluss der Leiter!")
      End If
      If .ErdungFehler Then
        If Not String.IsNullOrEmpty(.FehlerText) Then .FehlerText &= vbCrLf & vbCrLf
        .FehlerText &= Anwendung.Translate("1255") & vbCrLf
        .FehlerText &= Anwendung.Translate("Prüfen Sie die Definition dieser Leiter!")
      End If

      ' Shown with only an OK button; the same text stays in FehlerText for the caller.
      Anwendung.Hinweis(.FehlerText, "", System.Windows.MessageBoxButton.OK, Nothing)
    End With

  End Sub

#End Region

#Region "Endstromkreise"

  ''' <summary>
  ''' Marks the distributions of final circuits. Starting at each end node with ok = False, every
  ''' distribution passed while ok is False gets Endstromkreis = True, and ok becomes True after
  ''' passing a branch with overcurrent protection. Example: D3 ← Z3 (unprotected) ← D2 ← Z2
  ''' (protected) ← D1 marks D3 and D2 but not D1. If a distribution above the protection is already
  ''' marked from another path, ok turns False again and marking continues up to the next protected
  ''' branch.
  ''' </summary>
  Private Function SetzeEndstromkreise() As Boolean
    Try
      Dim Verteilung As clsVerteilung
      Dim Zweig As clsZweig = Nothing

      ' With no nodes the method returns False, which makes Anlagenplan skip the disconnection
      ' check.
      If Struktur.Knoten.Count < 1 Then Return False

      For Each KnotenStruktur In Struktur.Knoten
        ' Cleared for every node first, because the walk below reads earlier markings to decide
        ' where to stop marking.
        KnotenStruktur.Verteilung.PruefenVerteilung.Endstromkreis = False
      Next

      'Endknoten suchen
      For Each KnotenEndStruktur In Struktur.Knoten
        Dim ok As Boolean
        If KnotenEndStruktur.Verteilung.PruefenVerteilung.IstEndknoten Then
          ok = False
          Verteilung = KnotenEndStruktur.Verteilung
          'Vom Endknoten, rückwärts bis Einspeisung Verteilung suchen
          Do While Verteilung IsNot Nothing AndAlso _
                   Not Verteilung.IstNetzeinspeisung
            'Suchen, ob zwischen Startobjekt und Einspeisung ein Überstromschutz vorhanden ist
            ok = ok And (Not Verteilung.PruefenVerteilung.Endstromkreis)
            If ok = False Then
              Verteilung.PruefenVerteilung.Endstromkreis = True
            End If
            If Verteilung.IstNetzeinspeisung Then Exit Do
            If Verteilung.Get_ConnectionIN(Zweig) = False Then Exit Do
            If Zweig.PruefenZweig.IstUeberstromschutz Then
              ok = True
            End If
            ' Moves up one level to the distribution feeding this branch; the loop ends at the
            ' network feed or when no incoming branch is found.
            Zweig.Get_ConnectionIN(Verteilung)
          Loop
        End If
      Next

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

#End Region

#Region "Selektivität"
  ''' <summary>
  ''' Opens the selectivity database with the application's login data; if opening fails, the check
  ''' returns False without touching any result. Each branch is then checked together with
  ''' everything below it, and a False return from a branch, meaning an exception was recorded,
  ''' aborts the rest.
  ''' </summary>
  Private Function SelektivitaetPruefen() As Boolean

    Try
      Dim SelektivitaetDB As New SelektivitaetDB
      Dim ok As Boolean

      If SelektivitaetDB.Open(Anwendung.SelektivitaetDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, True) Then
        For Each ZweigStruktur In Struktur.Zweige
          If Selektivitaet(SelektivitaetDB, ZweigStruktur.Zweig, ok) Then
            If Not ok Then Struktur.PruefErgebnisse.Typ("Selektivitaet").ok = False
          Else
            Return False
          End If
        Next

        Return True
      Else
        Return False
      End If

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function


  ''' <summary>
  ''' Branches without an incoming distribution are skipped with ok = True. The recursion starts
  ''' with StartObjekt = Nothing and clears ok if any branch in the subtree fails.
  ''' </summary>
  Private Function Selektivitaet(ByVal SelektivitaetDB As SelektivitaetDB, _
                                 ByVal Zweig As clsZweig, _
                                 ByRef ok As Boolean) As Boolean

    Try
      ok = True

      If Zweig Is Nothing OrElse _
         Zweig.In_Verteilung Is Nothing Then Return True

      Dim Objekt As clsObjekt = Nothing

      Selektivitaet_Rekursion(SelektivitaetDB, Zweig, Objekt, ok)

      ' Exceptions inside the recursion are only stored in e, so they surface here as False; an
      ' exception already stored by an earlier check in this run has the same effect.
      Return Struktur.PruefErgebnisse.e Is Nothing
    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Depth-first walk: checks this branch, then recurses into every outgoing branch of its
  ''' downstream distribution, so one call covers the whole subtree. Because SelektivitaetPruefen
  ''' starts at every branch, inner branches are checked once for each branch above them. ok is only
  ''' ever set to False here.
  ''' </summary>
  Private Sub Selektivitaet_Rekursion(ByVal SelektivitaetDB As SelektivitaetDB, _
                                      ByVal Zweig As clsZweig, _
                                      ByVal StartObjekt As clsObjekt, _
                                      ByRef ok As Boolean)
    Try
      If Not Zweig.PruefenZweig.SelektivitaetPruefung(SelektivitaetDB, StartObjekt) Then
        ok = False
      End If

      Dim Verteilung As clsVerteilung = Zweig.Out_Verteilung
      Dim ZweigOut As clsZweig
      Dim ObjektOut As clsObjekt = Nothing

      ' Outgoing connections are numbered from 1; outputs that are not branches (such as loads)
      ' are skipped.
      For i As Int16 = 1 To Verteilung.Anzahl_Out()
        Verteilung.Get_ConnectionOUT(ObjektOut, i)
        If ObjektOut IsNot Nothing AndAlso _
           ObjektOut.ClassID = clsDef.enmClassID.Zweig Then
          ZweigOut = CType(ObjektOut, clsZweig)
          Selektivitaet_Rekursion(SelektivitaetDB, ZweigOut, StartObjekt, ok)
        End If
      Next
    Catch ex As Exception
      ' The exception is not rethrown; Selektivitaet detects it through e after the recursion
      ' returns.
      Struktur.PruefErgebnisse.e = ex
    End Try
  End Sub

#End Region

#Region "Staffelung Schutzorgane"

  ''' <summary>
  ''' Ermittelt die Strombegrenzung, die bis zur jeweiligen Verteilung wirksam sind
  ''' Weiters für Stichleitungen die untere Strombegrenzung, mit der die Schutzorgane 
  ''' in der Stichleitung staffelbar sind
  ''' </summary>
  Private Function StaffelungSchutzorganePruefen() As Boolean

    ' Runs grading for every branch; ok is reset per branch by StaffelungSchutzorgane, and a False
    ' return (recorded exception) stops the loop.
    Try
      Dim ok As Boolean

      For Each ZweigStruktur In Struktur.Zweige
        If StaffelungSchutzorgane(ZweigStruktur.Zweig, ok) Then
          If Not ok Then Struktur.PruefErgebnisse.Typ("StaffelungSchutzorgane").ok = False
        Else
          Return False
        End If
      Next

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Strom and MinStrom start at 0 on each call and StartObjekt starts as Nothing. The recursion
  ''' accumulates them while climbing from this branch toward the feed. On success the resulting
  ''' MinStrom becomes the branch's Strombegrenzung_out; otherwise 0 is stored, which
  ''' SpannungsFallPruefen treats as no current limitation.
  ''' </summary>
  Private Function StaffelungSchutzorgane(ByVal Zweig As clsZweig, ByRef ok As Boolean) As Boolean

    Try
      Dim Strom, MinStrom As Double
      Dim StartObjekt As clsObjekt

      ok = True

      If Zweig Is Nothing OrElse _
         Zweig.In_Verteilung Is Nothing Then Return True

      StartObjekt = Nothing

      ' The recursion takes Zweig ByRef and moves it upward, so afterwards Zweig may point to an
      ' ancestor or be Nothing; ZweigPtr keeps the branch the result belongs to.
      Dim ZweigPtr As clsZweig = Zweig 'Origininal Zweig() darf nicht überschrieben werden!
      If StaffelungSchutzorgane_Rekursion(Zweig, Strom, MinStrom, StartObjekt, ok) Then
        ZweigPtr.PruefenZweig.Strombegrenzung_out = MinStrom
      Else
        ZweigPtr.PruefenZweig.Strombegrenzung_out = 0.0R
      End If

      Return Struktur.PruefErgebnisse.e Is Nothing
    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Return contract: True with ok = True when the walk reaches a predecessor that is not a branch
  ''' or has no incoming distribution; True with ok = False when a branch check or the step upward
  ''' failed; False only for a Nothing branch or an exception. ok is reassigned at every level, so
  ''' only the level that ended the walk decides it.
  ''' </summary>
  Private Function StaffelungSchutzorgane_Rekursion(ByRef Zweig As clsZweig, _
                                                    ByRef Strom As Double, _
                                                    ByRef MinStrom As Double, _
                                                    ByRef StartObjekt As clsObjekt, _
                                                    ByRef ok As Boolean) As Boolean
    Try

      If Zweig IsNot Nothing Then
        ok = StaffelungSchutzorgane_Zweig(Zweig, Strom, MinStrom, StartObjekt)
        If ok Then
          'Weiter in Parallelzweige
        Else
          'Berechnung ohne Fehler abbrechen
          'Zweig ist eine Stromendebene
          Return True
        End If
      Else
        'Zweig=Nothing ; Pfad abbrechen, ohne Fehler
        Return False
      End If


      ' Zweig is now the predecessor branch set by StaffelungSchutzorgane_Zweig.
      If Zweig Is Nothing OrElse _
         Zweig.In_Verteilung Is Nothing Then Return True

      ' One recursion level per branch between the start and the feed.
      Return StaffelungSchutzorgane_Rekursion(Zweig, Strom, MinStrom, StartObjekt, ok) 'Rekursion
    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Zweig auf Staffelung Schutzorgane prüfen
  ''' </summary>
  Private Function StaffelungSchutzorgane_Zweig(ByRef Zweig As clsZweig, _
                                                ByRef Strom As Double, _
                                                ByRef MinStrom As Double, _
                                                ByRef StartObjekt As clsObjekt) As Boolean

    Dim Verteilung As clsVerteilung = Nothing
    Dim ok As Boolean
    Dim ObjektOut As clsObjekt

    ' The branch's own check updates Strom, MinStrom and StartObjekt in place, so values carry
    ' across levels. On success, the result becomes whether the upstream distribution has an
    ' incoming connection, and Zweig moves to that connection, or to Nothing if it is not a
    ' branch.
    ok = Zweig.PruefenZweig.StaffelungSchutzorganePruefung(Strom, MinStrom, StartObjekt)
    If ok Then
      ok = False
      If Zweig.Get_ConnectionIN(Verteilung) Then
        ObjektOut = Nothing
        ok = Verteilung.Get_ConnectionIN(ObjektOut)
        If TypeOf ObjektOut Is clsZweig Then
          Zweig = CType(ObjektOut, clsZweig)
        Else
          Zweig = Nothing
        End If
      End If
    End If

    Return ok

  End Function


#End Region

#Region "Spannungsfall"
  ''' <summary>
  ''' For every non-feed distribution, collects the branches up to the first one containing a
  ''' utility meter or house-connection fuse. It sums their voltage drops and compares the sum with
  ''' a limit that depends on what was found. The overcurrent check of the distribution's incoming
  ''' cable runs in the same pass.
  ''' </summary>
  Private Function SpannungsFallPruefen() As Boolean

    Try
      Dim Objekt As clsObjekt = Nothing
      Dim ZweigListe As New List(Of clsZweig)
      Dim Kein_HAK As Boolean
      Dim Spannungfall_Zaehler As Boolean
      Dim Spannungsfall, Spannungsfall_zul, Un As Double
      Dim Ik, Pn As Double

      Un = Struktur.Netz.Param_Un

      'Aufruf von Rückwärts vom Endknoten
      For Each KnotenStruktur In Struktur.Knoten
        With KnotenStruktur
          ' HAK_or_Zaehler returns False only after an exception, which skips this node.
          If .Verteilung.ID > 0 AndAlso _
             Not .Verteilung.IstNetzeinspeisung AndAlso _
             HAK_or_Zaehler(.Verteilung, ZweigListe, Objekt) Then


            'zweigListe kommt von hinten nach vorne
            If Objekt Is Nothing AndAlso _
               Not Struktur.Netz.IstGewerbebau Then
              'Im Gewerbebau sind auch Zeiger zulässig
              Struktur.PruefErgebnisse.Typ("Spannungsfall").ok = False
              ' Outside commercial networks, a path without a meter or house-connection fuse is an
              ' error; commercial networks continue and use Param_U_zul as the limit.
              .Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Kein_Spannungsfall)
            End If

            If Objekt IsNot Nothing OrElse _
               Struktur.Netz.IstGewerbebau Then

              ' Reset per node; Spannungfall_Zaehler records whether any branch on the path limits
              ' current.
              Spannungsfall = 0.0R
              Spannungfall_Zaehler = False

              'Spannungsfall berechnen
              'zweigListe kommt von hinten nach Vorne
              'Leitung=ZweigListe(0)
              'Verteilung=Leitung.Out_Verteilung
              'Zähler=ZweigListe(1)
              For Each ZweigPtr As clsZweig In ZweigListe
                ' Strombegrenzung_out comes from the grading check, and branches where it is 0 add
                ' nothing. If no branch on the path limits current, the branch at 573 reports
                ' missing limitation. The list is non-empty whenever this flag becomes True, which
                ' the access to ZweigListe(0) below relies on.
                If ZweigPtr.PruefenZweig.Strombegrenzung_out <> 0R Then
                  Spannungfall_Zaehler = True
                  Spannungsfall += ZweigPtr.PruefenZweig.GetSpannungsfall(2)
                Else
                  'wenn Strom unbegrenzt dann Spannungsfall=0
                End If
              Next
              'Grenzwert Spannungsfall
              If Spannungfall_Zaehler Then
                'Wenn kein Strom möglich, dann kein Spannungsfall
                If Struktur.PruefErgebnisse.Typ("Spannungsfall").Pruefen Then
                  Kein_HAK = False

                  If Objekt IsNot Nothing Then
                    ' A utility meter uses the network's permitted voltage drop; otherwise Objekt
                    ' is the house-connection fuse found on the path.
                    If Objekt.ClassID = clsDef.enmClassID.Zaehler Then
                      Spannungsfall_zul = Struktur.Netz.Param_U_zul
                    Else
                      Ik = CType(Objekt, clsSicherung).Param_Nennstrom
                      If Ik > 0R Then
                        ' Rated power from the fuse's rated current selects the limit. For
                        ' example, Un = 400: 63 A gives about 43.6 (limit 0.5), 250 A about 173.2
                        ' (1.0), 400 A about 277.1 (1.25), and 630 A about 436.5 (1.5).
                        Pn = Math.Sqrt(3.0R) * Ik * Un / 1000R
                        If Pn <= 100.0R Then
                          Spannungsfall_zul = 0.5R
                        ElseIf Pn <= 250.0R Then
                          Spannungsfall_zul = 1.0R
                        ElseIf Pn <= 400.0R Then
                          Spannungsfall_zul = 1.25R
                        Else
                          Spannungsfall_zul = 1.5R
                        End If
                      Else
                        ' A fuse with rated current 0 gives no limit and is reported as missing
                        ' house connection, without comparing the drop.
                        Kein_HAK = True
                      End If
                    End If
                  Else
                    Spannungsfall_zul = Struktur.Netz.Param_U_zul
                  End If

                  If Kein_HAK Then
                    'kein Hak im TPASS oder ein Verbraucher ist direkt am Verteiler angeschlossen
                    If Not .Verteilung.IstNetzeinspeisung Then .Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Kein_HAK)
                  Else
                    'prüfen, ob zwischen Hausanschluss und Verteiler im Gebäude eine Leitung ist
                    If Spannungsfall > 50.0R Then
                      'Fehler_Spannungsfall_50
                      Struktur.PruefErgebnisse.Typ("Spannungsfall").ok = False
                      ' Above 50 the drop is flagged separately, and no drop, limit or valid flag
                      ' is stored for the distribution.
                      .Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Spannungsfall_50)
                    Else
                      If Spannungsfall > Spannungsfall_zul Then
                        .Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Spannungsfall)
                        Struktur.PruefErgebnisse.Typ("Spannungsfall").ok = False
                      Else
                        ' Status Geprueft is set only within the limit, while the limit, the drop
                        ' and the valid flag are stored in both cases.
                        .Verteilung.Status = clsDef.enmObjektStatus.Geprueft
                      End If
                      .Verteilung.PruefenVerteilung.Grenzwert = Spannungsfall_zul
                      .Verteilung.PruefenVerteilung.Spannungsfall = Spannungsfall
                      .Verteilung.PruefenVerteilung.SpannungsfallValid = True
                    End If
                  End If
                End If

                ' Runs only when some branch limits current; ZweigListe(0) is the branch feeding
                ' this distribution.
                If Struktur.PruefErgebnisse.Typ("Ueberstromschutz").Pruefen Then
                  'hinter jedem Strombegrenzungsschutzorgan muss (Leitung oder Fest verdrahteter Verbraucher sein
                  If Not PruefeUeberstromschutzLeitung(KnotenStruktur, ZweigListe(0)) Then
                    Struktur.PruefErgebnisse.Typ("Ueberstromschutz").ok = False 'Überstrom von nächstem Verbraucher geteilt odr strom < Musterbereich
                  End If
                End If

              ' Reached when no branch on the path limits current; feeds never get here because of
              ' the condition at 481.
              ElseIf .Verteilung.IstNetzeinspeisung = False Then
                'Kein Spannungsfall weil kein strom fließt
                .Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Keine_Strombegrenzung)
                Struktur.PruefErgebnisse.Typ("Spannungsfall").ok = False
                Struktur.PruefErgebnisse.Typ("Ueberstromschutz").ok = False
              End If
            End If
          End If
        End With
      Next
      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function


#Region "Zählerende finden"

  ''' <summary>
  ''' Fills ZweigListe starting with the branch that feeds StartKnoten. Returns True with Objekt =
  ''' Nothing and an empty list when the incoming connection is not a branch.
  ''' </summary>
  Private Function HAK_or_Zaehler(ByVal StartKnoten As clsVerteilung, _
                                  ByVal ZweigListe As List(Of clsZweig), _
                                  ByRef Objekt As clsObjekt) As Boolean

    Try
      Dim ObjektOut As clsObjekt

      ZweigListe.Clear()

      'Erster Zweig finden
      ObjektOut = Nothing
      ' ObjektOut is cleared first, so if nothing is assigned the TypeOf test treats it as no
      ' branch.
      StartKnoten.Get_ConnectionIN(ObjektOut)
      If Not TypeOf ObjektOut Is clsZweig Then
        Objekt = Nothing
        Return True
      End If

      ZweigListe.Add(CType(ObjektOut, clsZweig))

      Return HAK_or_Zaehler_Rekursion(ZweigListe, Objekt)
    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function


  ''' <summary>
  ''' Examines the last collected branch: if it holds a meter or house-connection fuse, the search
  ''' ends with Objekt set and that branch last in the list. Otherwise it climbs to the predecessor
  ''' branch and recurses. Example: D3 ← Z3 ← D2 ← Z2 (utility meter) yields [Z3, Z2].
  ''' </summary>
  Private Function HAK_or_Zaehler_Rekursion(ByVal ZweigListe As List(Of clsZweig), _
                                            ByRef Objekt As clsObjekt) As Boolean
    Try
      Dim Zweig As clsZweig


      Zweig = ZweigListe(ZweigListe.Count - 1) 'Array geht von unten nach oben ZweigListe(0 -> Verbraucher

      If Zweig IsNot Nothing Then
        If HAK_or_Zaehler_Zweig(Zweig, Objekt) Then
          'Berechnung ohne Fehler abbrechen
          'Zweig ist eine Stromendebene
          Return True
        Else
          'Weiter in Vorgängerknoten
        End If
      Else
        'Zweig=Nothing ; Pfad abbrechen, ohne Fehler
        Return False
      End If

      ' The walk stops with Objekt = Nothing at the top; a predecessor with ID ≤ 1 is not added to
      ' the list.
      If Zweig Is Nothing OrElse Zweig.ID <= 1 Then Return True
      ZweigListe.Add(Zweig)


      Return HAK_or_Zaehler_Rekursion(ZweigListe, Objekt)

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

  Private Function HAK_or_Zaehler_Zweig(ByRef Zweig As clsZweig, ByRef Objekt As clsObjekt) As Boolean

    Dim Verteilung As clsVerteilung = Nothing
    Dim ObjektOut As clsObjekt
    Dim Zaehler As clsZaehler = Nothing

    ' A meter only counts if it is a utility meter, and it takes precedence over a
    ' house-connection fuse in the same branch.
    Zaehler = CType(Zweig.FindClassObjekt(clsDef.enmClassID.Zaehler), clsZaehler)
    If Zaehler IsNot Nothing AndAlso Zaehler.IstEVUZaehler Then
      Objekt = Zaehler
      Return True
    Else
      Objekt = Zweig.FindClassObjekt(clsDef.enmClassID.Sicherung_HAK)
      If Objekt IsNot Nothing Then
        Return True
      Else
        Objekt = Nothing
        'Hier einspeisung vorhanden!
        Zweig.Get_ConnectionIN(Verteilung)
        ObjektOut = Nothing
        Verteilung.Get_ConnectionIN(ObjektOut)
        If TypeOf ObjektOut Is clsZweig Then
          Zweig = CType(ObjektOut, clsZweig)
        Else
          Zweig = Nothing
        End If
        Return False 'Endebene
      End If
    End If

  End Function

#End Region

  ''' <summary>
  ''' Returns True when the branch has no cable, the cable length is 0 or less, or the permitted
  ''' current Iz covers the limiting current Ik. When Iz &lt; Ik, the cable gets an error flag. In
  ''' commercial networks an exception applies: if the fixed loads downstream up to the first socket
  ''' draw no more than Iz, the check passes and the cable gets status Ueberstrom_ok_Verbraucher,
  ''' while the earlier error flag stays.
  ''' </summary>
  Private Function PruefeUeberstromschutzLeitung(ByVal EingangKnoten As clsStruktur.clsKnotenStruktur, _
                                                 ByVal Zweig As clsZweig) As Boolean

    Try
      Dim Leitung As clsLeitung
      Dim Ik, Iz, Summe As Double
      Dim da As Boolean

      PruefeUeberstromschutzLeitung = False

      'Für Stichleitung kann Leitungsschutz fehlen -> 50m Regelausnahme
      Leitung = CType(Zweig.FindClassObjekt(clsDef.enmClassID.Leitung), clsLeitung)
      If Leitung IsNot Nothing Then
        If Leitung.Param_Laenge <= 0.0R Then
          'Stichleitung mit Länge gleich 0 hat kein Leitungsschutz
          PruefeUeberstromschutzLeitung = True
        Else
          Ik = Zweig.PruefenZweig.Strombegrenzung_out.Value
          Iz = Leitung.Param_Strom_zul
          If Iz < Ik Then
            ' A permitted current of 0 or less is reported as a load-rating error, and the
            ' commercial exception is not tried.
            If Iz <= 0.0R Then
              Leitung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Strombelastung)
            Else
              Leitung.AddFehler(clsDef.FlagFehlerStatus.Fehler_UeberstromLeitung)
              'Für Gewerblich genutzte Netze zusätzlich Überprüfung ob für die beiden fest angeschlossenen Verbraucher 
              'auch kein Überstromschutz erforderlich ist.
              If Struktur.Netz.IstGewerbebau Then

                Summe = 0.0R
                da = False
                Dim AnzahlVerbraucher As Integer = 0
                'Prüfung, ob zwischen Strombegrenzung und ersten Knoten mit Steckdose 2(bzw.1) fest angeschl. Verbraucher liegen, 
                If SummeVerbraucherstroeme_Rekursion(EingangKnoten, Summe, da, AnzahlVerbraucher) Then
                  ' The exception needs at least one fixed load, no socket found, and Iz ≥ the
                  ' load sum after rounding to whole amperes. For example, Iz = 31.6 and a sum of
                  ' 32.4 both round to 32, so the check passes; midpoints round to even, so 32.5
                  ' becomes 32.
                  If da = False And AnzahlVerbraucher > 0 AndAlso
                     Math.Round(Iz) >= Math.Round(Summe) Then
                    Leitung.Status = clsDef.enmObjektStatus.Ueberstrom_ok_Verbraucher
                    PruefeUeberstromschutzLeitung = True
                    ' The private flag is set here and never cleared in this class, so the hint
                    ' appears at most once per clsPruefen instance.
                    If Not Meldung_Ueberstrom_ok_Verbraucher Then
                      Meldung_Ueberstrom_ok_Verbraucher = True
                      Anwendung.Hinweis(Anwendung.Translate("In mindestens einem Zweig wird der Überstrom durch einen fest angeschlossenen Verbraucher begrenzt."), "", System.Windows.MessageBoxButton.OK, Nothing)
                    End If
                  End If
                End If
              End If
            End If
          Else
            PruefeUeberstromschutzLeitung = True
          End If
        End If
      Else
        'Kein Kabel gefunden, kein Leitungsschutz erforderlich. (Musterbereich?)
        PruefeUeberstromschutzLeitung = True
      End If

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Depth-first sum of the rated currents of loads below KnotenEingang. As soon as a socket is
  ''' met, Steckdose is True and the recursion returns True. A load whose rated current cannot be
  ''' determined makes the whole sum return False.
  ''' </summary>
  Private Function SummeVerbraucherstroeme_Rekursion(ByVal KnotenEingang As clsStruktur.clsKnotenStruktur,
                                                     ByRef Summe As Double,
                                                     ByRef Steckdose As Boolean,
                                                     ByRef AnzahlVerbraucher As Integer) As Boolean
    Try
      ' Add_Verbraucherstrom returns False for a socket or a missing rated current; returning
      ' Steckdose gives True for the first case and False for the second, unless a socket was
      ' found earlier.
      If Not Add_Verbraucherstrom(KnotenEingang, Summe, Steckdose, AnzahlVerbraucher) Then Return Steckdose

      For Each ZweigStruktur In KnotenEingang.Zweige
        If Not SummeVerbraucherstroeme_Rekursion(ZweigStruktur.KnotenAusgang, Summe, Steckdose, AnzahlVerbraucher) Then
          Return False
        End If
        If Steckdose Then Return True 'Rekursiv unterbrechen
      Next

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Ermittelt die Summe der Bemessungsströme der Lasten eines Knotens
  ''' Haben Verbraucher eine Steckose, so wird kein Strom addiert.
  ''' </summary>
  Private Function Add_Verbraucherstrom(ByVal KnotenEingang As clsStruktur.clsKnotenStruktur,
                                        ByRef Summe As Double,
                                        ByRef Steckdose As Boolean,
                                        ByRef AnzahlVerbraucher As Integer) As Boolean
    ' Counts only loads that are consumers, adding Anzahl × rated current (for example 2 × 16 A
    ' adds 32). A socket stops the loop at once, so loads after it in the same node are not
    ' counted.
    Dim Strom As Double
    For Each LastStruktur In KnotenEingang.Lasten
      If LastStruktur.Verbraucher.Param_Steckdose Then
        'Steckdose -> Einzelgerät fragen oder ändern Abbruch
        Steckdose = True
        Return False
      End If

      'keine Gebäude-Komponente untersuchen, welche wie eine Steckdose wäre
      If LastStruktur.Verbraucher.IstVerbraucher Then
        AnzahlVerbraucher += 1
        If LastStruktur.Verbraucher.Bemessungsstrom(Strom) Then
          'ungünstigste Phase, welche addiert werden muss, Anzahl kann bis zu 3 betragen
          Summe += LastStruktur.Verbraucher.Anzahl * Strom
        Else
          Return False
        End If
      End If

    Next

    Return True
  End Function
#End Region

#Region "Verbraucherversorgung "
  ''' <summary>
  ''' For every load connected to a distribution, compares the distribution's current limitation
  ''' with Anzahl × the load's rated current, both rounded to 0.1 A. For example, a 16 A limit and 2
  ''' × 10 A fails. Loads that are switched off, have no rated current or sit behind a limitation of
  ''' 0 or less are not judged.
  ''' </summary>
  Private Function VerbraucherPruefen() As Boolean
    Try
      Dim I_Mess As Double
      Dim I_Nenn As Double
      Dim Verteilung As clsVerteilung

      Verteilung = Nothing

      For Each LastStruktur In Struktur.Lasten
        'Vom Verbraucher Rückwärts suchen bis die vorhergehende Verteilung gefunden
        If LastStruktur.Verbraucher.Get_ConnectionIN(Verteilung) Then

          'Strombegrenzung der vorhergehenden Verteilung
          I_Mess = Verteilung.PruefenVerteilung.Strombegrenzung
          If I_Mess > 0.0R AndAlso LastStruktur.Verbraucher.Param_An AndAlso LastStruktur.Verbraucher.Bemessungsstrom(I_Nenn) Then
            If Math.Round(I_Mess, 1) < Math.Round(LastStruktur.Verbraucher.Anzahl * I_Nenn, 1) Then
              'Verbraucher nicht versorgt
              LastStruktur.Verbraucher.AddFehler(clsDef.FlagFehlerStatus.Fehler_Verbraucher)
              Struktur.PruefErgebnisse.Typ("VerbraucherVersorgung").ok = False
            Else
              LastStruktur.Verbraucher.Status = clsDef.enmObjektStatus.Geprueft
            End If
          End If
        End If
      Next

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Takes the largest current magnitude among the connected phases 1 to 3 of each branch and flags
  ''' every overcurrent protective device in that branch whose maximum rated current is below it.
  ''' For example, phase currents 12 and 18 against a 16 A device fail.
  ''' </summary>
  Private Function VerbraucherLastbedingungPruefen() As Boolean

    Try
      Dim I_Dauer As Double
      Dim ObjektZweig As clsObjekt

      Struktur.PruefErgebnisse.Typ("LastenVersorgung").ok = True

      For Each ZweigStruktur In Struktur.Zweige

        ' The -1 start leaves I_Dauer at -1 when no phase is connected, so no device in that
        ' branch is flagged unless its rating is negative.
        I_Dauer = -1.0R
        For i As Int16 = 1 To 3
          If ZweigStruktur.Verbunden(i) AndAlso _
             ZweigStruktur.I(i).Betrag > I_Dauer Then I_Dauer = ZweigStruktur.I(i).Betrag
        Next
        For j As Int32 = 1 To ZweigStruktur.Zweig.AnzahlObjekte
          ObjektZweig = ZweigStruktur.Zweig.Objekt(CType(j, Int16))
          If TypeOf ObjektZweig Is clsDef.ISchutzorgan AndAlso _
             (CType(ObjektZweig, clsDef.ISchutzorgan)).IstUeberstromSchutz AndAlso _
             CType(ObjektZweig, clsDef.ISchutzorgan).SchutzorganNennstrom_max < I_Dauer Then
            ObjektZweig.AddFehler(clsDef.FlagFehlerStatus.Fehler_SchutzorganBetriebsstrom)
            'Schutzorgan zu schwach oder Sicherung zu schwach
            Struktur.PruefErgebnisse.Typ("LastenVersorgung").ok = False
          End If
        Next
      Next
      Return True
    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function


#End Region

#Region "Kurzschlussschutz"

#Region "Ermittlung der Kurzschlussströme"

  ''' <summary>
  ''' Public entry that returns only the combined source and transformer impedance and discards the
  ''' individual components. False means missing parameters or an exception; e is set only for an
  ''' exception.
  ''' </summary>
  Public Shared Function TrafoImpedanz(ByVal Netz As clsNetz,
                                       ByRef Z As Komplex,
                                       ByRef e As Exception) As Boolean
    Dim RQ, XQ, RT, XT, R0Q, X0Q, R0T, X0T As Double
    Dim Keine_Parameter As Boolean

    Return KurzschlussstromImpedanzen(Netz,
                                      Z,
                                      RQ, XQ, R0Q, X0Q,
                                      RT, XT, R0T, X0T,
                                      Keine_Parameter,
                                      e)
  End Function

  ''' <summary>
  ''' Computes source and transformer resistance and reactance for the two supported feed types; any
  ''' other type sets KeineParameter and returns False. For example, an "NS" feed with Un = 400, IKQ
  ''' = 10 and RX = 0.5 gives XQ ≈ 0.042 × 0.4117 ≈ 0.01729, RQ ≈ 0.00865, X0Q ≈ 0.01643 and R0Q ≈
  ''' 0.0346.
  ''' </summary>
  Private Shared Function KurzschlussstromImpedanzen(ByVal Netz As clsNetz,
                                              ByRef Z_Trafo As Komplex,
                                              ByRef RQ As Double, ByRef XQ As Double,
                                              ByRef R0Q As Double, ByRef X0Q As Double,
                                              ByRef RT As Double, ByRef XT As Double,
                                              ByRef R0T As Double, ByRef X0T As Double,
                                              ByRef KeineParameter As Boolean,
                                              ByRef e As Exception) As Boolean

    Dim Un, ZQ1, ZT1 As Double


    Try
      Un = Netz.Param_Un

      KeineParameter = False

      If Netz.Param_EinspeisungTyp = "NS" Then

        ' Missing short-circuit data for an "NS" feed counts as missing parameters, not as an
        ' exception.
        If Netz.Param_Netz_IKQ = 0R Or Netz.Param_Netz_RX < 0 Then
          KeineParameter = True
          Return False
        End If

        XQ = (If(Un <= 400, IkMaxFaktor_Bis400, IkMaxFaktor_Ueber400) * Un / Netz.Param_Netz_IKQ / 1000R) * Math.Sqrt(3R / (8.7025R + 36 * Netz.Param_Netz_RX ^ 2))
        RQ = Netz.Param_Netz_RX * XQ
        X0Q = IkMinFaktor * XQ
        R0Q = 4.0R * RQ

        'Innenwiderstände Trafo auf Null setzen
        ZT1 = 0.0R
        RT = 0.0R
        XT = 0.0R
        X0T = 0.0R
        R0T = 0.0R

      ElseIf Netz.Param_EinspeisungTyp = "MS" Then
        If Netz.Param_Netz_SKQ = 0R Or Netz.Param_Trafo_Sr = 0 Then
          KeineParameter = True
          Return False
        End If

        ' For an "MS" feed, the source reactance is 0.995 of ZQ1 and the resistance is a tenth of
        ' that reactance; the source has no zero-sequence part. For example, Un = 400 and SKQ =
        ' 500 give ZQ1 = 0.000352.
        ZQ1 = QFaktor * Un * Un / (1000000.0R * Netz.Param_Netz_SKQ)
        XQ = 0.995R * ZQ1
        RQ = 0.1R * XQ
        X0Q = 0.0R
        R0Q = 0.0R

        ' Transformer impedance and resistance are divided by Param_Trafo_Anzahl, so parallel
        ' units lower both; for example, Uk = 4, one unit, Ur = 400 and Sr = 630 give ZT1 ≈
        ' 0.01016. The reactance then follows from ZT1 and RT by the Pythagorean relation.
        ZT1 = ((Netz.Param_Trafo_Uk / (Netz.Param_Trafo_Anzahl * 100)) * (Netz.Param_Trafo_Ur ^ 2)) / (1000.0R * Netz.Param_Trafo_Sr)
        RT = 1000 * Netz.Param_Trafo_Pk * (Netz.Param_Trafo_Ur ^ 2) / ((1000.0R * Netz.Param_Trafo_Sr) ^ 2) / Netz.Param_Trafo_Anzahl
        XT = Math.Sqrt(ZT1 * ZT1 - RT * RT)

        X0T = IkMinFaktor * XT
        R0T = RT

        ' A total resistance of 0 or less is reported as missing parameters.
        If (RQ + RT) <= 0.0R Then
          KeineParameter = True
          Return False
        End If
      Else
        KeineParameter = True
        Return False
      End If

      Z_Trafo = Komplex.FromKartesisch(RT + RQ, XT + XQ)

      Return True

    Catch ex As Exception
      e = ex
      Return False
    End Try

  End Function

  ''' <summary>
  ''' For each non-feed distribution fed by a branch with ID &gt; 1, it sums line impedances back to
  ''' the feed and adds source and transformer parts. It stores the minimum 1- and 2-pole currents
  ''' (with the 70 °C conversion) and the maximum 1-, 2- and 3-pole currents (without it). A value
  ''' of -1 marks a current that does not apply to the conductor count.
  ''' </summary>
  Private Function KurzschlussstromBerechnen() As Boolean
    Try
      Dim RQ, XQ, RT, XT, R0Q, X0Q, R0T, X0T, RL, XL, R0L, X0L As Double
      Dim Ikm1_min, Ikm2_min, Ikm1_max, Ikm2_max, Ikm3_max As Double
      Dim Z_Trafo As Komplex
      Dim Keine_Parameter As Boolean
      Dim Zweig As clsZweig
      Dim AnzahlLeiter As Int16
      Dim Un As Double

      If Not KurzschlussstromImpedanzen(Struktur.Netz,
                                        Z_Trafo,
                                        RQ, XQ, R0Q, X0Q,
                                        RT, XT, R0T, X0T,
                                        Keine_Parameter,
                                        Struktur.PruefErgebnisse.e) Then
        ' Missing parameters set a translated message; an exception is already in e through the
        ' ByRef argument.
        If Keine_Parameter Then Struktur.PruefErgebnisse.FehlerText = Anwendung.Translate("1251")
        Return False
      End If

      Zweig = Nothing

      Un = Struktur.Netz.Param_Un

      For Each KnotenStruktur In Struktur.Knoten
        'Aufruf von Rückwärts vom Endknoten
        With KnotenStruktur
          If Not .Verteilung.IstNetzeinspeisung Then
            .Verteilung.Get_ConnectionIN(Zweig)
            ' Distributions fed by a branch with ID ≤ 1 get no short-circuit values written.
            If Zweig IsNot Nothing AndAlso _
               Zweig.ID > 1 Then
              'Leitung.Ident 1.000-A1 als Zweig bedeutet letztes Ende erreicht

              LeitungKurzschlussImpedanzen(KnotenStruktur.Verteilung, RL, XL, True)
              RL += RQ + RT
              XL += XQ + XT
              NullsystemImpedanzen(KnotenStruktur.Verteilung, R0L, X0L, True, True)
              R0L += R0Q + R0T
              X0L += X0Q + X0T

              'Kurzschlussstrom 1polig (ZE-Rs)
              'Korrekturfaktor Cmin = 0,95
              Ikm1_min = IkMinFaktor * Math.Sqrt(3.0R) * Un / Math.Sqrt((2.0R * RL + R0L) ^ 2 + (2.0R * XL + X0L) ^ 2)

              'Kurzschlussstrom 2polig (BE-Rs)
              NullsystemImpedanzen(KnotenStruktur.Verteilung, R0L, X0L, True, False)
              R0L += R0Q + R0T
              X0L += X0Q + X0T

              Ikm2_min = -1.0R
              ' The number of outer conductors of the incoming branch decides which multi-pole
              ' currents are computed, both here and for the maxima below.
              AnzahlLeiter = Zweig.Verschaltung.AnzahlAussenleiter
              If AnzahlLeiter >= 2 Then
                'Kurzschlussstrom zwischen Außenleiterpunkten
                Ikm2_min = 0.475R * Un / Math.Sqrt(RL * RL + XL * XL)
              End If
              .Verteilung.PruefenVerteilung.Kurzschlussstrom_1pol_min = Ikm1_min
              .Verteilung.PruefenVerteilung.Kurzschlussstrom_2pol_min = Ikm2_min

              'Kurzschlussstrom am Anfang der Leitung
              LeitungKurzschlussImpedanzen(KnotenStruktur.Verteilung, RL, XL, False)
              RL += RQ + RT
              XL += XQ + XT
              NullsystemImpedanzen(KnotenStruktur.Verteilung, R0L, X0L, False, True)
              R0L += R0Q + R0T
              X0L += X0Q + X0T


              'Kurzschlussstrom 1polig (ZE-Rs)
              'Korrekturfaktor Cmax = 1.1 si. 4.3.1.1 / DIN VDE 0102  
              Ikm1_max = -1.0R
              Ikm1_max = IIf(Un <= 400, IkMaxFaktor_Bis400, IkMaxFaktor_Ueber400) * Math.Sqrt(3.0R) * Un / Math.Sqrt((2.0R * RL + R0L) ^ 2 + (2.0R * XL + X0L) ^ 2)

              'Kurzschlussstrom 2polig (BE-Rs)
              NullsystemImpedanzen(KnotenStruktur.Verteilung, R0L, X0L, False, False)
              R0L += R0Q + R0T
              X0L += X0Q + X0T


              Ikm2_max = -1.0R
              Ikm3_max = -1.0R
              If AnzahlLeiter = 3 Then
                ' With 3 outer conductors both maxima are set, and with 2 only the 2-pole maximum.
                ' For example, Un = 400 and |Z| ≈ 0.1118 (R = 0.1, X = 0.05) give Ikm2_max ≈ 1878
                ' and Ikm3_max ≈ 2169.
                Ikm2_max = 0.5R * IIf(Un <= 400, IkMaxFaktor_Bis400, IkMaxFaktor_Ueber400) * Un / Math.Sqrt(RL * RL + XL * XL)
                Ikm3_max = 1 / Math.Sqrt(3.0R) * IIf(Un <= 400, IkMaxFaktor_Bis400, IkMaxFaktor_Ueber400) * Un / Math.Sqrt(RL * RL + XL * XL)
              ElseIf AnzahlLeiter = 2 Then
                Ikm2_max = 0.5R * IIf(Un <= 400, IkMaxFaktor_Bis400, IkMaxFaktor_Ueber400) * Un / Math.Sqrt(RL * RL + XL * XL)
              End If

              KnotenStruktur.Verteilung.PruefenVerteilung.Kurzschlussstrom_1pol_max = Ikm1_max
              KnotenStruktur.Verteilung.PruefenVerteilung.Kurzschlussstrom_2pol_max = Ikm2_max
              KnotenStruktur.Verteilung.PruefenVerteilung.Kurzschlussstrom_3pol_max = Ikm3_max
            End If
          End If
        End With

      Next

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Sums R and X of every branch from StartKnoten up to the feed. A branch that reports no
  ''' impedance contributes nothing. For example, (0.05, 0.01) plus (0.02, 0.005) gives (0.07,
  ''' 0.015). The sums start at 0, so reused ByRef variables do not accumulate across calls.
  ''' </summary>
  Private Function LeitungKurzschlussImpedanzen(ByVal StartKnoten As clsVerteilung,
                                                ByRef Rk As Double,
                                                ByRef Xk As Double,
                                                ByVal Umrechnung_auf_70C As Boolean) As Boolean
    Dim Zweig As clsZweig
    Dim Verteilung As clsVerteilung
    Dim R, X As Double

    Try
      Zweig = Nothing
      Verteilung = StartKnoten
      Rk = 0.0R
      Xk = 0.0R

      'Von der Verteilung rückwärts bis zur Einspeisung
      Do While Verteilung IsNot Nothing AndAlso
               Not Verteilung.IstNetzeinspeisung
        If Not Verteilung.Get_ConnectionIN(Zweig) Then Exit Do
        If Zweig.PruefenZweig.KurzschlussImpedanzen(R, X, Umrechnung_auf_70C) Then
          Rk += R
          Xk += X
        End If
        Zweig.Get_ConnectionIN(Verteilung)
      Loop

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Zero-sequence counterpart of LeitungKurzschlussImpedanzen; Einpolig is passed to every branch,
  ''' and the sums start at 0 on each call.
  ''' </summary>
  Private Function NullsystemImpedanzen(ByVal StartKnoten As clsVerteilung,
                                        ByRef R0k As Double,
                                        ByRef X0k As Double,
                                        ByVal Umrechnung_auf_70C As Boolean,
                                        ByVal Einpolig As Boolean) As Boolean
    Dim Zweig As clsZweig
    Dim Verteilung As clsVerteilung
    Dim R0, X0 As Double

    Try
      Zweig = Nothing
      Verteilung = StartKnoten
      R0k = 0.0R
      X0k = 0.0R

      'Von der Verteilung rückwärts bis zur Einspeisung
      Do While Verteilung IsNot Nothing AndAlso
               Not Verteilung.IstNetzeinspeisung
        If Not Verteilung.Get_ConnectionIN(Zweig) Then Exit Do
        If Zweig.PruefenZweig.NullsystemImpedanzen(R0, X0, Umrechnung_auf_70C, Einpolig) Then
          R0k += R0
          X0k += X0
        End If
        Zweig.Get_ConnectionIN(Verteilung)
      Loop

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

#End Region

#Region "TN-System"

  ''' <summary>
  ''' For each distribution it walks up to the feed, builds the loop impedances and takes the
  ''' shortest branch trip time at the node's minimum short-circuit current. It then sets the
  ''' permitted time T_zul and flags the node if the trip time exceeds it; with TT_KSVDE_2006 it
  ''' also applies the 50 V test to values stored earlier by the TT pass.
  ''' </summary>
  Private Function TN_Kurzschlussschutz_Instrom(ByVal VDE As clsAnlage.enmVDE_100,
                                                ByVal TT_KSVDE_2006 As Boolean) As Boolean

    Try
      Dim Abschaltzeit As Double
      Dim Abschaltzeit_Zweig As Double
      Dim FI_Abschaltung As Boolean
      Dim FI_Abschaltung_Zweig As Boolean
      Dim FILS_Satz_im_Stromkreis As Boolean
      Dim Z_PE, Z_S, Z_Trafo As Komplex
      Dim RL, XL As Double
      Dim ZweigPtr As clsZweig = Nothing
      Dim Verteilung As clsVerteilung
      Dim Verteilung_LS As clsVerteilung = Nothing

      ' Without a source impedance the pass returns False; e is set only if an exception occurred.
      If Not TrafoImpedanz(Struktur.Netz, Z_Trafo, Struktur.PruefErgebnisse.e) Then Return False

      For Each KnotenStruktur In Struktur.Knoten
        With KnotenStruktur
          Abschaltzeit = -1.0R
          FI_Abschaltung = False
          Dim Ik_min = .Verteilung.PruefenVerteilung.Kurzschlussstrom_min
          Z_S = Z_Trafo
          Z_PE = New Komplex
          FILS_Satz_im_Stromkreis = False
          Verteilung_LS = Nothing
          Verteilung = .Verteilung
          Do While Verteilung IsNot Nothing AndAlso
                   Not Verteilung.IstNetzeinspeisung
            'Über alle oder nur angeschloßene Zweige
            If Not Verteilung.Get_ConnectionIN(ZweigPtr) Then Exit Do
            LeitungKurzschlussImpedanzen(Verteilung, RL, XL, True)
            ' At each level, the full impedance from the current distribution back to the feed is
            ' added twice to Z_S, on top of the transformer impedance.
            Z_S += 2R * Komplex.FromKartesisch(RL, XL)
            ' Z_PE receives the path impedance from the first distribution, walking upward, whose
            ' incoming branch holds a house-connection fuse, and it is added only once.
            If FILS_Satz_im_Stromkreis = False Then
              If ZweigPtr.FindClassObjekt(clsDef.enmClassID.Sicherung_HAK) IsNot Nothing Then
                Z_PE += Komplex.FromKartesisch(RL, XL)
                FILS_Satz_im_Stromkreis = True
              End If
            End If
            If ZweigPtr.PruefenZweig.Abschaltzeit(Ik_min, Abschaltzeit_Zweig, FI_Abschaltung_Zweig) Then
              ' A value of -1 means no branch has reported a trip time yet; after that the shorter
              ' time wins and its residual-current flag is taken with it.
              If Abschaltzeit = -1.0R Then
                Abschaltzeit = Abschaltzeit_Zweig
                FI_Abschaltung = FI_Abschaltung_Zweig
              ElseIf Abschaltzeit_Zweig < Abschaltzeit Then
                Abschaltzeit = Abschaltzeit_Zweig
                FI_Abschaltung = FI_Abschaltung_Zweig
              End If
            End If
            ZweigPtr.Get_ConnectionIN(Verteilung)
            ' Set after the first step, so it holds the distribution directly above the node;
            ' TN_Kurzschlussschutz_VDE_alt receives it as the parent.
            If Verteilung_LS Is Nothing Then Verteilung_LS = Verteilung
          Loop

          'Anforderung an Abschaltzeit
          .Verteilung.PruefenVerteilung.Abschaltzeit = Abschaltzeit
          .Verteilung.PruefenVerteilung.FI_Abschaltung = FI_Abschaltung
          ' T_zul is a property passed ByRef, so VB writes the value chosen by the called Sub back
          ' to it after the call.
          Select Case VDE
            Case clsAnlage.enmVDE_100.VDE_2008_06
              'VDE f=50Hz  E=220..230..240* U0=230...400...690 230=>0,4sec 400=>0,2sec 690=>0,12sec
              TN_Kurzschlussschutz_VDE_alt(.Verteilung, Verteilung_LS, Z_PE, Z_S, .Verteilung.T_zul)
            Case Else
              'VDE f=50Hz  E=220..230..240* U0=230...400...690 
              '6.3.3.2.3 Maßnahme zur Ergänzung
              'Übertromschutzeinrichtung In <= 32 A  400V =>0,4sec 690V =>0,2sec
              '                               In > 32A  400V => 5 sec 690V =>5 sec
              'TT - Netz 1 Sekunde
              TN_Kurzschlussschutz_VDE_neu(.Verteilung, TT_KSVDE_2006, .Verteilung.T_zul)
          End Select


          ' Nodes without any reported trip time (still -1) are not judged.
          If Abschaltzeit > 0.0R Then
            'Überprüfung der maximal zulässigen Abschaltzeit
            If VDE = clsAnlage.enmVDE_100.VDE_2008_06 Then
              If Abschaltzeit > .Verteilung.T_zul Then
                'nicht abgeschaltet
                Struktur.PruefErgebnisse.Typ("Abschaltbedingung").ok = False
                .Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Kurzschlussschutz)
              End If
            Else
              'VDE f=50Hz  E=220..230..240* U0=230...400...690 
              '6.3.3.2.3 Maßnahme zur Ergänzung
              '400V =>0,4sec 690V =>0,2sec
              If Abschaltzeit > .Verteilung.T_zul Then
                'nicht rechtzeitig abgeschaltet
                Struktur.PruefErgebnisse.Typ("Abschaltbedingung").ok = False
                .Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Kurzschlussschutz)
              ElseIf TT_KSVDE_2006 Then
                If .Verteilung.PruefenVerteilung.FI_Abschaltung Then
                  Dim R_PE As Double = .Verteilung.PruefenVerteilung.R_PE
                  Dim IA As Double = .Verteilung.PruefenVerteilung.Ausloesestrom_min
                  ' Touch-voltage test using the TT pass results. For example, R_PE = 0.5 and RA =
                  ' 30 with IA = 1.5 gives 45.75 (passes), while IA = 2 gives 61 (fails).
                  If IA > 0.0R AndAlso (R_PE + Struktur.Netz.Param_TT_RA) * IA > 50.0R Then
                    Struktur.PruefErgebnisse.Typ("Abschaltbedingung").ok = False
                    .Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Kurzschlussschutz)
                  End If
                End If
              End If
            End If
          End If

        End With
      Next

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

#End Region

#Region "TT-System"

  ''' <summary>
  ''' For each distribution it walks up to the feed, taking the smallest trip current reported by
  ''' the branches on the path. It also sums protective-conductor resistance up to and including the
  ''' first branch with a house-connection fuse. Both values are stored for the TN pass; with
  ''' SetKnotenStatus it also flags nodes whose (R_PE + Param_TT_RA) × trip current exceeds 50.
  ''' </summary>
  Private Function TT_Kurzschlussschutz_Instrom(ByVal SetKnotenStatus As Boolean) As Boolean


    Try
      Dim Ausloesestrom As Double
      Dim Ausloesestrom_Zweig As Double
      Dim FILS_Satz_im_Stromkreis As Boolean
      Dim FI_Abschaltung As Boolean
      Dim RL, XL, R_PE As Double
      Dim ZweigPtr As clsZweig = Nothing
      Dim Verteilung As clsVerteilung

      For Each KnotenStruktur In Struktur.Knoten
        With KnotenStruktur

          Ausloesestrom = -1.0R
          R_PE = 0.0R
          FILS_Satz_im_Stromkreis = False
          FI_Abschaltung = False
          Verteilung = .Verteilung
          Do While Verteilung IsNot Nothing AndAlso
                   Not Verteilung.IstNetzeinspeisung
            'Über alle oder nur angeschloßene Zweige
            If Not Verteilung.Get_ConnectionIN(ZweigPtr) Then Exit Do
            If LeitungKurzschlussImpedanzen(Verteilung, RL, XL, True) Then
              If Not FI_Abschaltung Then
                ' RL is the full path resistance from this distribution back to the feed, added at
                ' every level until a house-connection fuse has been passed; the level holding the
                ' fuse is still included.
                R_PE += RL
              End If
            End If
            If ZweigPtr.FindClassObjekt(clsDef.enmClassID.Sicherung_HAK) IsNot Nothing Then
              FILS_Satz_im_Stromkreis = True
              FI_Abschaltung = True
            End If
            If ZweigPtr.PruefenZweig.Get_Ausloesestrom(Ausloesestrom_Zweig) Then
              If Ausloesestrom = -1.0R Then
                Ausloesestrom = Ausloesestrom_Zweig
              ElseIf Ausloesestrom_Zweig < Ausloesestrom Then
                'Größerer nur mehr, wenn TNS hereinkommt
                'Bei minimalsten Laststrom der FI-LS
                Ausloesestrom = Ausloesestrom_Zweig
              End If
            End If
            ZweigPtr.Get_ConnectionIN(Verteilung)
          Loop
          ' Without a house-connection fuse on the path, no protective-conductor resistance is
          ' kept.
          If Not FILS_Satz_im_Stromkreis Then R_PE = 0.0R
          .Verteilung.PruefenVerteilung.Ausloesestrom_min = Ausloesestrom
          .Verteilung.PruefenVerteilung.R_PE = R_PE
          ' For example, R_PE = 1.2, RA = 20 and a trip current of 2.5 give 53, which exceeds 50
          ' and is flagged; a trip current of -1 (none found) skips the test.
          If SetKnotenStatus AndAlso
             Ausloesestrom > 0.0R Then
            'UL = I * PE(R_PE + RTT_A)
            If (R_PE + Struktur.Netz.Param_TT_RA) * Ausloesestrom > 50.0R Then
              'Spannung Rpe*Ia > 50V 
              Struktur.PruefErgebnisse.Typ("Abschaltbedingung").ok = False
              .Verteilung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Kurzschlussschutz)
            End If
          End If

        End With
      Next

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

#End Region

  ''' <summary>
  ''' Chooses the permitted trip time from the node's load situation. Case 1 applies when the first
  ''' output of CheckVerbraucher is False, case 2 when a socket is reported, case 3 when a parent
  ''' exists whose circuit has no socket, and case 4 otherwise, including when there is no parent.
  ''' </summary>
  Private Sub TN_Kurzschlussschutz_VDE_alt(ByVal Verteilung As clsVerteilung,
                                             ByVal Verteilung_uebergeordnet As clsVerteilung,
                                             ByVal Z_PE As Komplex,
                                             ByVal Z_S As Komplex,
                                             ByRef T_zul As Double)


    Dim Verbraucher_i As Boolean
    Dim Verbraucher_Steckdose As Boolean

    Verteilung.PruefenVerteilung.CheckVerbraucher(Verbraucher_i, Verbraucher_Steckdose)

    Dim Fall = If(Verbraucher_i = False, 1,
                  If(Verbraucher_Steckdose, 2,
                  If(Verteilung_uebergeordnet IsNot Nothing AndAlso
                     Verteilung_uebergeordnet.PruefenVerteilung.Steckdose = False, 3,
                  4)))

    Select Case Fall

      Case 1 'normal: befestigt, Stichleitung ohne Steckdose
        'B.1 Max. Abschaltzeiten , Tabelle 41A:1400-05
        '   U0(230...400...690V)...Nennwechselspg. T(für 5 sec) 230=>0,4sec 400=>0,2sec 690=>0,12sec
        T_zul = 5.0R

      Case 2 'befestigt mit Steckdose im Stromkreis
        'B.1 Max. Abschaltzeiten , Tabelle 41A:1400-05
        '   U0(230...400...690V)...Nennwechselspg. T(für 5 sec) 230=>0,4sec 400=>0,2sec 690=>0,12sec
        If Struktur.Netz.Param_Un <= 400 Then
          ' Thresholds by Param_Un: up to 400 gives 0.4 s, up to 690 gives 0.2 s, and above that
          ' 0.1 s.
          T_zul = 0.4R
        ElseIf Struktur.Netz.Param_Un <= 690 Then
          T_zul = 0.2R
        Else
          T_zul = 0.1R
        End If

      Case 3 'Stichleitung 3 - An am Verteiler
        ' - Abschaltzeit kann am Verteiler eingehalten werden
        T_zul = 5.0R

      Case 4 'Stichleitung 4 - Steckdose
        ' For example, with Un0 = 230 and |Z_S| = 1.0 the bound is about 0.217: |Z_PE| = 0.2
        ' allows 5 s, while 0.3 falls back to the voltage thresholds, for example 0.4 s at Un =
        ' 400.
        If Z_PE.Betrag <= 50.0R / Struktur.Netz.Param_Un0 * Z_S.Betrag Then
          '5sec <= 50 / U0 * ZS
          T_zul = 5.0R
        ElseIf Struktur.Netz.Param_Un <= 400 Then
          'B.1 Max. Abschaltzeiten , Tabelle 41A:1400-05
          '   U0(230...400...690V)...Nennwechselspg. T(für 5 sec) 230=>0,4sec 400=>0,2sec 690=>0,12sec
          T_zul = 0.4R
        ElseIf Struktur.Netz.Param_Un <= 690 Then
          T_zul = 0.2R
        Else
          T_zul = 0.1R
        End If

    End Select

  End Sub

  ''' <summary>
  ''' Final circuits with a current limitation up to 32 use the voltage thresholds; for example, Un
  ''' = 400 and a 16 A limitation give 0.4 s. Larger final circuits and all other distributions get
  ''' 1 s when TT_KSVDE_2006 is set and 5 s otherwise. Endstromkreis must already be set by
  ''' SetzeEndstromkreise.
  ''' </summary>
  Private Sub TN_Kurzschlussschutz_VDE_neu(ByVal Verteilung As clsVerteilung,
                                             ByVal TT_KSVDE_2006 As Boolean,
                                             ByRef T_zul As Double)

    If Verteilung.PruefenVerteilung.Endstromkreis = True Then
      If Verteilung.PruefenVerteilung.Strombegrenzung <= 32.0R Then
        'B.1 Max. Abschaltzeiten , Tabelle 41A:1400-05
        '   U0(230...400...690V)...Nennwechselspg. T(für 5 sec) 230=>0,4sec 400=>0,2sec 690=>0,12sec
        If Struktur.Netz.Param_Un <= 400 Then
          T_zul = 0.4R
        ElseIf Struktur.Netz.Param_Un <= 690 Then
          T_zul = 0.2R
        Else
          T_zul = 0.1R
        End If
      Else
        'TN-S-System In>32A 5sec TT-S-System In>32A 1 sec
        If TT_KSVDE_2006 Then
          T_zul = 1.0R
        Else
          T_zul = 5.0
        End If
      End If
    Else
      'TN-S-System 5sec TT-S-System Verteilerzuleitung 1 sec
      If TT_KSVDE_2006 Then
        T_zul = 1.0R
      Else
        T_zul = 5.0
      End If
    End If

  End Sub


#End Region

#Region "Steckdosen"
  '''Jeder Verteiler kann Steckdosen haben -> Bestimmt die Abschaltzeit am Stromkreis und am Verteiler

  Private Function SetzeSteckdosen() As Boolean

    ' Marks every distribution between a socket and the feed with Steckdose = True, the feed
    ' included. A walk stops early at a distribution that is already marked, because everything
    ' above it was marked by an earlier socket.
    Try
      Dim VerteilungSteckdose As clsVerteilung
      Dim ZweigSteckdose As clsZweig

      VerteilungSteckdose = Nothing
      ZweigSteckdose = Nothing

      For Each KnotenStruktur In Struktur.Knoten
        ' Cleared first, because the walk uses existing markings to stop early.
        KnotenStruktur.Verteilung.PruefenVerteilung.Steckdose = False
      Next

      'Steckdosen suchen
      For Each LastStruktur In Struktur.Lasten
        If LastStruktur.Verbraucher.Param_Steckdose Then
          'Vom Steckdose rückwärts bis Einspeisung Verteilung suchen
          If LastStruktur.Verbraucher.Get_ConnectionIN(VerteilungSteckdose) Then
            Do
              'Suchen, ob zwischen Startobjekt und Einspeisung eine Steckdose vorhanden ist
              If VerteilungSteckdose.PruefenVerteilung.Steckdose Then Exit Do

              VerteilungSteckdose.PruefenVerteilung.Steckdose = True
              If VerteilungSteckdose IsNot Nothing AndAlso VerteilungSteckdose.IstNetzeinspeisung Then Exit Do
              If VerteilungSteckdose.Get_ConnectionIN(ZweigSteckdose) = False Then Exit Do

              ZweigSteckdose.Get_ConnectionIN(VerteilungSteckdose)
            Loop
          End If
        End If
      Next


      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

#End Region

#Region "Verschaltung jedes Pol einen Schutzorganes mit externen Kreis muss eindeutig sein"
  'Jeder Leiter eines Kreises muss in einem Schutzorgan Mit- und Rückleiter schalten
  'Fehlerhafte Verschaltungen: Ein Objekt hat zwei Verschaltungen zu unterschiedlichen Leiterbündel
  Private Function VerschaltungSchutzorgane() As Boolean

    ' Flags every switchable object in each branch whose connection check is enabled and reports a
    ' wiring error against the branch's Verschaltung. The result is assigned to the Typ entry
    ' rather than only cleared, so a network without such objects passes.
    Try
      Dim Zweig As clsZweig
      Dim Objekt As clsObjekt
      Dim SchutzorganRichtig, SchutzorganenRichtigeVerschaltung As Boolean

      SchutzorganenRichtigeVerschaltung = True

      For Each ZweigStruktur In Struktur.Zweige
        Zweig = ZweigStruktur.Zweig
        For j As Int32 = 1 To Zweig.AnzahlObjekte
          Objekt = Zweig.[Objekt](CType(j, Int16))
          SchutzorganRichtig = True

          If TypeOf Objekt Is clsObjekt.IVerschaltbar Then
            Dim _objIVer = DirectCast(Objekt, clsObjekt.IVerschaltbar)
            If _objIVer.VerschaltungPruefen Then
              If _objIVer.HatVerschaltungsfehler(Zweig.Verschaltung) Then
                Objekt.AddFehler(clsDef.FlagFehlerStatus.Fehler_SchutzorganVerschaltung)
                SchutzorganRichtig = False
              End If
            End If
          End If

          SchutzorganenRichtigeVerschaltung = SchutzorganenRichtigeVerschaltung And SchutzorganRichtig
        Next
      Next

      Struktur.PruefErgebnisse.Typ("LeiterzuordnungPole").ok = SchutzorganenRichtigeVerschaltung

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function


  ''' <summary>
  ''' Same walk as VerschaltungSchutzorgane, but it flags objects whose wiring to the branch's
  ''' Verschaltung is ambiguous.
  ''' </summary>
  Private Function VerschaltungSchutzorganeEindeutigkeit() As Boolean

    Try
      Dim Zweig As clsZweig
      Dim Objekt As clsObjekt
      Dim SchutzorganRichtig, SchutzorganenRichtigeVerschaltung As Boolean

      SchutzorganenRichtigeVerschaltung = True

      For Each ZweigStruktur In Struktur.Zweige
        Zweig = ZweigStruktur.Zweig
        For j As Int32 = 1 To Zweig.AnzahlObjekte
          Objekt = Zweig.[Objekt](CType(j, Int16))
          SchutzorganRichtig = True
          If TypeOf Objekt Is clsObjekt.IVerschaltbar Then
            Dim _objIVer = DirectCast(Objekt, clsObjekt.IVerschaltbar)
            If _objIVer.VerschaltungPruefen AndAlso _objIVer.IsVerschaltungMehrdeutig(Zweig.Verschaltung) Then
              Objekt.AddFehler(clsDef.FlagFehlerStatus.Fehler_SchutzorganVerschaltungMehrdeutig)
              SchutzorganRichtig = False
            End If
          End If
          SchutzorganenRichtigeVerschaltung = SchutzorganenRichtigeVerschaltung And SchutzorganRichtig
        Next
      Next

      Struktur.PruefErgebnisse.Typ("LeiterzuordnungPoleEindeutig").ok = SchutzorganenRichtigeVerschaltung

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function

#End Region

#Region "Adernanzahl"
  ''' <summary>
  ''' Checks only cables longer than 0. A branch needing no conductors, or a negative number, is a
  ''' circuit error. A cable with more than one but fewer conductors than needed is a core-count
  ''' error, for example 3 cores where 5 are needed; counts of 0 or 1 are not compared.
  ''' </summary>
  Private Function AdernAnzahlPruefen() As Boolean

    Try
      Dim Zweig As clsZweig
      Dim AdernAnzahlRichtig As Boolean
      Dim Leiteranzahl As Integer
      Dim Leitung As clsLeitung

      AdernAnzahlRichtig = True

      For Each ZweigStruktur In Struktur.Zweige
        Zweig = ZweigStruktur.Zweig
        Leitung = ZweigStruktur.Zweig.Leitung
        If Leitung.Param_Laenge > 0.0R Then
          If Zweig.PruefenZweig.AnzahlNotwendigerLeiter <= 0 Then
            Leitung.AddFehler(clsDef.FlagFehlerStatus.Fehler_Stromkreis)
            AdernAnzahlRichtig = False
          Else
            Leiteranzahl = Leitung.Kabel_LeiterAnzahl
            If Leiteranzahl > 1 AndAlso
               Leiteranzahl < Zweig.PruefenZweig.AnzahlNotwendigerLeiter Then
              Leitung.AddFehler(clsDef.FlagFehlerStatus.Fehler_AderAnzahl)
              AdernAnzahlRichtig = False
            End If
          End If
        End If
      Next

      Struktur.PruefErgebnisse.Typ("Adernanzahl").ok = AdernAnzahlRichtig

      Return True

    Catch ex As Exception
      Struktur.PruefErgebnisse.e = ex
      Return False
    End Try

  End Function
#End Region

#End Region

#End Region


End Class
