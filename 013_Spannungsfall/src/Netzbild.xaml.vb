' Draws a supply diagram of a feeder cable followed by a single- or three-phase branch and a
' consumer, lets the user edit fuses, cables and the consumer in dialogs, and computes the voltage
' drop along the two cable sections. ElementeInitialisieren binds each diagram element to its
' input data and display controls. RefreshData shows the branch for the current Phase.
' BerechnungStarten derives current, drops, load voltage and maximum cable lengths from the
' display values. The Pruefe methods turn those results into flags in Randbedingungen, which the
' click handlers use to decide whether to open the boundary-condition dialog. All of these share
' the class fields at the end of the class.
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports WPFControls
Imports InstromKernel

Public Class Netzbild

    Public Sub New()
        Try
            InitializeComponent()
            ' InitializeComponent has to come first, because the two meter controls handed to
            ' clsMessinstrumente are only created by it.
            Messintrumente = New clsMessinstrumente(U_Messgeraet, I_Messgeraet)
            TexteSpeichernButton.Visibility = Windows.Visibility.Collapsed

        Catch ex As System.Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    Public Sub InitResource(ByVal Resourcen As clsResourcen)
        Try
            ' Messintrumente is created in the constructor, so this must not run before the
            ' instance exists.
            Messintrumente.Init(Resourcen)
            ToolTipService.SetToolTip(Einphasig, "1-phasiger Spannungsfall")
            ToolTipService.SetToolTip(Dreiphasig, "3-phasiger Spannungsfall")
            ToolTipService.SetToolTip(Berechnung, "Berechnung durchführen")
            ToolTipService.SetToolTip(Me.Formeln, "Berechnungsformlen anzeigen")
            ToolTipService.SetToolTip(Me.Erlaeuterung, "Erläuterung zum Spannungsfall")
        Catch ex As System.Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    Public Sub RefreshData()
        Try
            ' Any Phase value other than "3-phasig" falls to the single-phase branch, including an
            ' unset Phase.
            If Phase = "3-phasig" Then
                NH_3.Visibility = Windows.Visibility.Visible
                Anzeige_IN2_3.Visibility = Windows.Visibility.Visible
                Anzeige_SN2_3.Visibility = Windows.Visibility.Visible
                Leitung2_3.Visibility = Windows.Visibility.Visible
                Anzeige_RL2_3.Visibility = Windows.Visibility.Visible
                Anzeige_QL2_3.Visibility = Windows.Visibility.Visible
                Anzeige_LL2_3.Visibility = Windows.Visibility.Visible
                Verbraucher_3.Visibility = Windows.Visibility.Visible
                Anzeige_V3.Visibility = Windows.Visibility.Visible

                NH_2.Visibility = Windows.Visibility.Collapsed
                Anzeige_IN2_2.Visibility = Windows.Visibility.Collapsed
                Anzeige_SN2_2.Visibility = Windows.Visibility.Collapsed
                Leitung2_2.Visibility = Windows.Visibility.Collapsed
                Anzeige_RL2_2.Visibility = Windows.Visibility.Collapsed
                Anzeige_QL2_2.Visibility = Windows.Visibility.Collapsed
                Anzeige_LL2_2.Visibility = Windows.Visibility.Collapsed
                Verbraucher_2.Visibility = Windows.Visibility.Collapsed
                Anzeige_V2.Visibility = Windows.Visibility.Collapsed
                ' Forces a synchronous layout pass so the controls just made visible are measured
                ' and arranged before their values are read below.
                Me.UpdateLayout()

                ' A display showing zero or less gets its element re-initialized from the matching
                ' input data object; a display that already holds a positive value is left as it
                ' is.
                If Anzeige_RL2_3.Value <= 0 Then
                    Leitung2_3.Init(Eingabedaten.R_2_3)
                End If

                Me.UpdateLayout()
                If Anzeige_IN1.Value <= 0 Then
                    IN1.Init(Eingabedaten.IN_1)
                End If

                Me.UpdateLayout()
                If Anzeige_IN2_3.Value <= 0 Then
                    NH_3.Init(Eingabedaten.IN_2_3)
                End If

                Me.UpdateLayout()
                If Anzeige_V3.Value <= 0 Then
                    Verbraucher_3.Init(Eingabedaten.Verbraucher3)
                End If

            Else
                NH_3.Visibility = Windows.Visibility.Collapsed
                Anzeige_IN2_3.Visibility = Windows.Visibility.Collapsed
                Anzeige_SN2_3.Visibility = Windows.Visibility.Collapsed
                Leitung2_3.Visibility = Windows.Visibility.Collapsed
                Anzeige_RL2_3.Visibility = Windows.Visibility.Collapsed
                Anzeige_QL2_3.Visibility = Windows.Visibility.Collapsed
                Anzeige_LL2_3.Visibility = Windows.Visibility.Collapsed
                Verbraucher_3.Visibility = Windows.Visibility.Collapsed
                Anzeige_V3.Visibility = Windows.Visibility.Collapsed

                NH_2.Visibility = Windows.Visibility.Visible
                Anzeige_IN2_2.Visibility = Windows.Visibility.Visible
                Anzeige_SN2_2.Visibility = Windows.Visibility.Visible
                Leitung2_2.Visibility = Windows.Visibility.Visible
                Anzeige_RL2_2.Visibility = Windows.Visibility.Visible
                Anzeige_QL2_2.Visibility = Windows.Visibility.Visible
                Anzeige_LL2_2.Visibility = Windows.Visibility.Visible
                Verbraucher_2.Visibility = Windows.Visibility.Visible
                Anzeige_V2.Visibility = Windows.Visibility.Visible
                ' Mirror of the three-phase branch: the _3 controls are collapsed, the _2 controls
                ' shown, and the same zero-value re-initialization follows.
                Me.UpdateLayout()

                If Anzeige_RL2_2.Value <= 0 Then
                    Leitung2_2.Init(Eingabedaten.R_2_2)
                End If

                Me.UpdateLayout()
                If Anzeige_IN1.Value <= 0 Then
                    IN1.Init(Eingabedaten.IN_1)
                End If

                Me.UpdateLayout()
                If Anzeige_IN2_2.Value <= 0 Then
                    NH_2.Init(Eingabedaten.IN_2_2)
                End If

                Me.UpdateLayout()
                If Anzeige_V2.Value <= 0 Then
                    Verbraucher_2.Init(Eingabedaten.Verbraucher2)
                End If

            End If
        Catch ex As System.Exception
            SyviNor.AppError.Message(ex)
        End Try
    End Sub

    Public Sub ElementeInitialisieren()
        Try
            ' Indices 1 to 6 are the flags used by the checks; index 0 is not touched anywhere in
            ' this class.
            Randbedingungen(1) = False
            Randbedingungen(2) = False
            Randbedingungen(3) = False
            Randbedingungen(4) = False
            Randbedingungen(5) = False
            Randbedingungen(6) = False

            ' Both Phase and vPhase start as single-phase, so the consumer handlers see no
            ' mismatch until one of them changes.
            Phase = "1-phasig"
            vPhase = Phase

            With Eingabedaten
                ' Both the _2 and the _3 branch elements are initialized, so switching Phase later
                ' only changes visibility and does not need new data.
                Verbraucher_2.Init(.Verbraucher2)
                RL1.Init(.R_1)
                Leitung2_2.Init(.R_2_2)
                IN1.Init(.IN_1)
                NH_2.Init(.IN_2_2)
                NH_3.Init(.IN_2_3)
                Leitung2_3.Init(.R_2_3)
                Verbraucher_3.Init(.Verbraucher3)

                ' Each element gets up to three display controls for its values; the mouse
                ' handlers further down accept clicks on these displays as well as on the element
                ' itself.
                IN1.MesswertAnzeige = Anzeige_IN1
                IN1.MesswertAnzeige2 = Anzeige_SN1

                RL1.MesswertAnzeige = Anzeige_RL1
                RL1.MesswertAnzeige2 = Anzeige_QL1
                RL1.MesswertAnzeige3 = Anzeige_LL1

                Leitung2_2.MesswertAnzeige = Anzeige_RL2_2
                Leitung2_2.MesswertAnzeige2 = Anzeige_QL2_2
                Leitung2_2.MesswertAnzeige3 = Anzeige_LL2_2

                Leitung2_3.MesswertAnzeige = Anzeige_RL2_3
                Leitung2_3.MesswertAnzeige2 = Anzeige_QL2_3
                Leitung2_3.MesswertAnzeige3 = Anzeige_LL2_3

                NH_2.MesswertAnzeige = Anzeige_IN2_2
                NH_2.MesswertAnzeige2 = Anzeige_SN2_2

                NH_3.MesswertAnzeige = Anzeige_IN2_3
                NH_3.MesswertAnzeige2 = Anzeige_SN2_3

                Verbraucher_2.MesswertAnzeige = Anzeige_V2

                Verbraucher_3.MesswertAnzeige = Anzeige_V3
            End With

        Catch ex As System.Exception
            SyviNor.AppError.Message(ex, False)
        End Try
    End Sub

    'Sichert die Ausgabeart in der Variable und berechnet das neue Netzbild
    Private Sub Einphasig_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Einphasig.Click
        Phase = "1-phasig"
        vPhase = Phase

        ' Recalculates first, so the cable check compares against the maximum lengths of this mode.
        RefreshData()
        BerechnungStarten()

        PruefeLeitungen()
        PruefeVerbraucher()
        PruefeSicherungen()
    End Sub

    'Sichert die Ausgabeart in der Variable und berechnet das neue Netzbild
    Private Sub Dreiphasig_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Dreiphasig.Click
        Phase = "3-phasig"
        vPhase = Phase

        ' Same order as the single-phase button: recalculate, then check.
        RefreshData()
        BerechnungStarten()

        PruefeLeitungen()
        PruefeVerbraucher()
        PruefeSicherungen()
    End Sub

    ''' <summary>
    ''' LayoutUpdated fires on every layout pass, and RefreshData forces several of them. The
    ''' blnStart flag is cleared first so the fixed start texts and meter values are written only
    ''' once.
    ''' </summary>
    Private Sub Netzbild_LayoutUpdated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LayoutUpdated
        If blnStart Then
            blnStart = False
            lbldu1.Wert = " = 0,15 %"
            lbldu2.Wert = " = 1,59 %"
            lbldges2.Wert = " = 1,741 %"
            Anzeige_L1max.Wert = " = 16,4 m"
            Anzeige_L2max.Wert = " = 18,1 m"

            I_Messgeraet.Value = 15.4
            ' Matches the initial VerbSpannung field value of 226.
            U_Messgeraet.Value = 226

        End If
    End Sub

    Private Sub Netzbild_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Brings visibility in line with Phase once the control is loaded, after
        ' ElementeInitialisieren has had the chance to set Phase.
        RefreshData()
    End Sub

#Region "Methoden für Elemente"

    'Eingabe-Dialoge
    Private Sub ShowNHSicherungDialog(ByVal NHSicherung As clsSicherung)
        ' The dialog receives the clsSicherung object itself, so anything it changes is already
        ' visible to the checks run after ShowDialog returns.
        Dim SicherungDialog As New SicherungDialog
        SicherungDialog.Owner = MainWindow.GetInstance
        ' The "F" argument is passed as it stands for all three fuses.
        SicherungDialog.Init(Anwendung.Resources, "F", NHSicherung)
        SicherungDialog.ShowDialog()
    End Sub

    Private Sub IN1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IN1.MouseLeftButtonDown, Anzeige_IN1.MouseLeftButtonDown, Anzeige_SN1.MouseLeftButtonDown

        ShowNHSicherungDialog(Eingabedaten.IN_1)

        ' Removes the hover marking from the element and from both of its displays, because the
        ' click may have come from any of the three.
        IN1.myMouseFrame.Unmark()
        Anzeige_IN1.MouseFrame.Unmark()
        Anzeige_SN1.MouseFrame.Unmark()

        PruefeLeitungen()
        PruefeVerbraucher()
        PruefeSicherungen()


        ' Only flags 1, 2, 3 and 6 are tested here, since those are the checks that compare
        ' against fuse values; the dialog opens only when one of them is set.
        If Randbedingungen(1) = True Or Randbedingungen(2) = True Or Randbedingungen(3) = True Or Randbedingungen(6) = True Then
            RandErgebnisse()
        End If

    End Sub

    Private Sub NH_2_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles NH_2.MouseLeftButtonDown, Anzeige_IN2_2.MouseLeftButtonDown, Anzeige_SN2_2.MouseLeftButtonDown

        ShowNHSicherungDialog(Eingabedaten.IN_2_2)

        NH_2.myMouseFrame.Unmark()
        Anzeige_IN2_2.MouseFrame.Unmark()
        Anzeige_SN2_2.MouseFrame.Unmark()

        PruefeLeitungen()
        PruefeVerbraucher()
        PruefeSicherungen()


        If Randbedingungen(1) = True Or Randbedingungen(2) = True Or Randbedingungen(3) = True Or Randbedingungen(6) = True Then
            RandErgebnisse()
        End If

    End Sub

    Private Sub NH_3_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles NH_3.MouseLeftButtonDown, Anzeige_IN2_3.MouseLeftButtonDown, Anzeige_SN2_3.MouseLeftButtonDown

        ShowNHSicherungDialog(Eingabedaten.IN_2_3)

        NH_3.myMouseFrame.Unmark()
        Anzeige_IN2_3.MouseFrame.Unmark()
        Anzeige_SN2_3.MouseFrame.Unmark()

        PruefeLeitungen()
        PruefeVerbraucher()
        PruefeSicherungen()


        If Randbedingungen(1) = True Or Randbedingungen(2) = True Or Randbedingungen(3) = True Or Randbedingungen(6) = True Then
            RandErgebnisse()
        End If

    End Sub

    Private Sub ShowKabelDialog(ByVal Impedanz As clsImpedanz)
        Dim KabelDialog As New KabelDialog
        KabelDialog.Owner = MainWindow.GetInstance
        KabelDialog.Init(Anwendung.Resources, Impedanz)
        KabelDialog.ShowDialog()
    End Sub

    Private Sub ShowVerbraucherDialog(ByVal Verbraucher As clsVerbraucher)
        Dim VerbraucherDial As New VerbraucherDialog
        VerbraucherDial.Owner = MainWindow.GetInstance
        VerbraucherDial.Init(Anwendung.Resources, Verbraucher)
        VerbraucherDial.ShowDialog()
    End Sub

    Private Sub RL1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles RL1.MouseLeftButtonDown, Anzeige_RL1.MouseLeftButtonDown, Anzeige_QL1.MouseLeftButtonDown, Anzeige_LL1.MouseLeftButtonDown

        ' A cable change runs only the cable check. The consumer and fuse flags keep their
        ' previous values.
        ShowKabelDialog(Eingabedaten.R_1)

        RL1.myMouseFrame.Unmark()
        Anzeige_RL1.MouseFrame.Unmark()
        Anzeige_QL1.MouseFrame.Unmark()
        Anzeige_LL1.MouseFrame.Unmark()
        PruefeLeitungen()
        ' Flag 1 (feeder load) and flag 4 (feeder length) are the two that concern the feeder
        ' cable.
        If Randbedingungen(1) Or Randbedingungen(4) Then
            RandErgebnisse()
        End If
    End Sub

    Private Sub Leitung2_2_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Leitung2_2.MouseLeftButtonDown, Anzeige_RL2_2.MouseLeftButtonDown, Anzeige_QL2_2.MouseLeftButtonDown, Anzeige_LL2_2.MouseLeftButtonDown

        ShowKabelDialog(Eingabedaten.R_2_2)

        Leitung2_2.myMouseFrame.Unmark()
        Anzeige_RL2_2.MouseFrame.Unmark()
        Anzeige_QL2_2.MouseFrame.Unmark()
        Anzeige_LL2_2.MouseFrame.Unmark()
        PruefeLeitungen()
        ' Flags 2 and 5 are always set from the branch cable of the active mode, so both branch
        ' cable handlers test the same pair.
        If Randbedingungen(2) Or Randbedingungen(5) Then
            RandErgebnisse()
        End If
    End Sub

    Private Sub Leitung2_3_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Leitung2_3.MouseLeftButtonDown, Anzeige_RL2_3.MouseLeftButtonDown, Anzeige_QL2_3.MouseLeftButtonDown, Anzeige_LL2_3.MouseLeftButtonDown

        ShowKabelDialog(Eingabedaten.R_2_3)

        Leitung2_3.myMouseFrame.Unmark()
        Anzeige_RL2_3.MouseFrame.Unmark()
        Anzeige_QL2_3.MouseFrame.Unmark()
        Anzeige_LL2_3.MouseFrame.Unmark()
        PruefeLeitungen()
        If Randbedingungen(2) Or Randbedingungen(5) Then
            RandErgebnisse()
        End If
    End Sub

    Private Sub Verbraucher_3_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Verbraucher_3.MouseLeftButtonDown, Anzeige_V3.MouseLeftButtonDown

        Dim vPL As Double

        ' Saves the consumer power from before the dialog so it can be put back if Phase has
        ' changed.
        vPL = Eingabedaten.Verbraucher3.Leistung

        ShowVerbraucherDialog(Eingabedaten.Verbraucher3)

        Verbraucher_3.myMouseFrame.Unmark()
        Anzeige_V3.MouseFrame.Unmark()

        ' When Phase no longer equals vPhase after the dialog, Phase is set back to vPhase. The
        ' power just entered is moved to the single-phase consumer, and this consumer gets back
        ' its saved power.
        If Phase <> vPhase Then
            Phase = vPhase
            Eingabedaten.Verbraucher2.Leistung = Eingabedaten.Verbraucher3.Leistung
            Eingabedaten.Verbraucher3.Leistung = vPL
        End If

        ' The consumer power feeds both the current and du1Max, so a full recalculation runs
        ' before the checks, unlike the cable and fuse handlers.
        RefreshData()
        BerechnungStarten()

        PruefeLeitungen()
        PruefeVerbraucher()
        PruefeSicherungen()

        If Randbedingungen(6) = True Then
            RandErgebnisse()
        End If

    End Sub

    Private Sub Verbraucher_2_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Verbraucher_2.MouseLeftButtonDown, Anzeige_V2.MouseLeftButtonDown

        Dim vPL As Double

        vPL = Eingabedaten.Verbraucher2.Leistung

        ShowVerbraucherDialog(Eingabedaten.Verbraucher2)

        Verbraucher_2.myMouseFrame.Unmark()
        Anzeige_V2.MouseFrame.Unmark()

        ' Same restore as for the three-phase consumer, with the roles swapped. The new power
        ' moves to Verbraucher3 and Verbraucher2 gets its saved value back.
        If Phase <> vPhase Then
            Phase = vPhase
            Eingabedaten.Verbraucher3.Leistung = Eingabedaten.Verbraucher2.Leistung
            Eingabedaten.Verbraucher2.Leistung = vPL
        End If

        RefreshData()
        BerechnungStarten()

        PruefeLeitungen()
        PruefeVerbraucher()
        PruefeSicherungen()

        If Randbedingungen(6) = True Then
            RandErgebnisse()
        End If

    End Sub

    Private Sub Berechnung_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Berechnung.Click
        BerechnungStarten()
        ' Results are always shown after a fresh calculation, even when no flag is set.
        Ergebnisse()

    End Sub

    'Berechnnung für die angegebeben Randbedingungen ausführen
    Public Sub BerechnungStarten()
        ' The feeder limit du1Max rises in steps with the load of the active mode: up to 100000
        ' gives 0.5, up to 250000 gives 1, up to 400000 gives 1.25, and above that 1.5.
        Dim Last As Double = If(Phase = "1-phasig", Anzeige_V2.Value, Anzeige_V3.Value)
        If Last <= 100000 Then
            du1Max = 0.5
        ElseIf Last > 100000 And Last <= 250000 Then
            du1Max = 1
        ElseIf Last > 250000 And Last <= 400000 Then
            du1Max = 1.25
        Else
            du1Max = 1.5
        End If

        ' Any material string other than "Kupfer" gets 35, not just one specific alternative.
        If Eingabedaten.R_1.Material = "Kupfer" Then
            L1Kappa = 56
        Else
            L1Kappa = 35
        End If

        If Phase = "1-phasig" Then
            If Eingabedaten.R_2_2.Material = "Kupfer" Then
                L2Kappa = 56
            Else
                L2Kappa = 35
            End If
            ' Single-phase current is 230 divided by the loop resistance, counted twice for both
            ' conductors, plus the load resistance 230²/P. With RL1 = 0.1, RL2_2 = 0.2 and P =
            ' 2300, that gives 230 / (0.6 + 23) ≈ 9.75.
            Strom = 230 / (2 * (Anzeige_RL1.Value + Anzeige_RL2_2.Value) + 230 ^ 2 / Anzeige_V2.Value)
            ' 200/230 equals 2·I·R as a percentage of 230. For the example, du1 ≈ 9.75 · 0.1 ·
            ' 0.87 ≈ 0.85 and du2 ≈ 1.70.
            du1 = Strom * Anzeige_RL1.Value * 200 / 230
            du2 = Strom * Anzeige_RL2_2.Value * 200 / 230
            ' 52900 is 230², so this is I · 230² / P. For the example, 9.75 · 23 ≈ 224.2.
            VerbSpannung = 52900 * Strom / Anzeige_V2.Value
            ' The fuse cap is applied only after du1, du2 and VerbSpannung are computed. It
            ' affects only the current sent to the meters and to the formula dialog.
            If Strom > Anzeige_IN2_2.Value Then
                Strom = Anzeige_IN2_2.Value
            End If
            ' With du1Max = 0.5, QL1 = 16, kappa = 56 and IN1 = 63, this gives 0.5 · 400 · 16 · 56
            ' / (173 · 63) ≈ 16.4 m. The feeder formula is the same in both modes.
            L1max = du1Max * 400 * Anzeige_QL1.Value * L1Kappa / (173 * Anzeige_IN1.Value)
            ' With du2Max = 3, QL2_2 = 1.5, kappa = 56 and IN2_2 = 16, this gives 3 · 230 · 1.5 ·
            ' 56 / (200 · 16) ≈ 18.1 m.
            L2max = du2Max * 230 * Anzeige_QL2_2.Value * L2Kappa / (200 * Anzeige_IN2_2.Value)
        Else
            If Eingabedaten.R_2_3.Material = "Kupfer" Then
                L2Kappa = 56
            Else
                L2Kappa = 35
            End If
            ' Three-phase current uses the phase voltage 400/√3 over single-conductor resistances
            ' plus the load term 400²/P. With RL1 = 0.1, RL2_3 = 0.2 and P = 16000, that gives
            ' 230.9 / 10.3 ≈ 22.4.
            Strom = 400 / Math.Sqrt(3) / (Anzeige_RL1.Value + Anzeige_RL2_3.Value + 400 ^ 2 / Anzeige_V3.Value)
            ' 173/400 is about √3·100/400. For the example, du1 ≈ 22.4 · 0.1 · 0.4325 ≈ 0.97 and
            ' du2 ≈ 1.94.
            du1 = Strom * Anzeige_RL1.Value * 173 / 400
            du2 = Strom * Anzeige_RL2_3.Value * 173 / 400
            ' For the example, √3 · 160000 · 22.4 / 16000 ≈ 388.
            VerbSpannung = Math.Sqrt(3) * 400 ^ 2 * Strom / Anzeige_V3.Value
            If Strom > Anzeige_IN2_3.Value Then
                Strom = Anzeige_IN2_3.Value
            End If
            L1max = du1Max * 400 * Anzeige_QL1.Value * L1Kappa / (173 * Anzeige_IN1.Value)
            L2max = du2Max * 400 * Anzeige_QL2_3.Value * L2Kappa / (173 * Anzeige_IN2_3.Value)
        End If

        ' Messintrumente receives the capped current and the load voltage.
        Messintrumente.AnzeigeAnpassen(Strom, VerbSpannung)

        'Einstellungen überprüfen, ob Spannungsfall < 100 %
        If du1 + du2 > 100 Then
            ' A single drop above 100 is cut to 100 and the other set to 0. Otherwise the larger
            ' drop is reduced so the sum is exactly 100. For example, du1 = 70 and du2 = 50 become
            ' 50 and 50.
            If du1 > 100 Then
                du1 = 100
                du2 = 0
            ElseIf du2 > 100 Then
                du2 = 100
                du1 = 0
            Else
                If du1 > du2 Then
                    du1 = 100 - du2
                Else
                    du2 = 100 - du1
                End If
            End If
        End If
        lbldu1.Wert = " = " & Format(du1, "0.00") & " %"
        lbldu2.Wert = " = " & Format(du2, "0.00") & " %"
        lbldges2.Wert = " = " & Format((du1 + du2), "0.000") & " %"
        Anzeige_L1max.Wert = " = " & Format(L1max, "0.0") & " m"
        Anzeige_L2max.Wert = " = " & Format(L2max, "0.0") & " m"

        ' The voltmeter shows the uncapped load voltage.
        U_Messgeraet.Value = VerbSpannung
    End Sub

    'Ausgabe-Form für Spannungsfall
    Private Sub Ergebnisse()
        Dim Auswertung As New ErgebnisDialog()

        'Erstellung Standardtext Dialogfeld Ergebnisse
        If du1 <= du1Max And du2 <= du2Max And du1 + du2 <= 4.0 Then
            'Alle Randbedingungen eingehalten
            SpgfallErgebnis = 0
        ElseIf du1 > du1Max And du2 <= du2Max And du1 + du2 <= 4.0 Then
            'Durchfall Netzteil
            SpgfallErgebnis = 1
        ElseIf du1 > du1Max And du2 > du2Max And du1 + du2 <= 4.0 Then
            'Durchfall Stromkreisverteiler
            SpgfallErgebnis = 2
        ElseIf du1 > du1Max And du2 > du2Max And du1 + du2 > 4.0 Then
            'Randbedingung Entstörung nicht erreicht
            SpgfallErgebnis = 3
        ElseIf du1 <= du1Max And du2 > du2Max And du1 + du2 <= 4.0 Then
            'Durchfall Endsicherung
            SpgfallErgebnis = 4
        ElseIf du1 <= du1Max And du2 > du2Max And du1 + du2 > 4.0 Then
            'Durchfall Entstörung
            SpgfallErgebnis = 5
        ElseIf du1 > du1Max And du2 <= du2Max And du1 + du2 > 4.0 Then
            'Durchfall Netzteil und Entstörung
            SpgfallErgebnis = 6
        ElseIf du1 <= du1Max And du2 <= du2Max And du1 + du2 > 4.0 Then
            'Durchfall Entstörung allein
            SpgfallErgebnis = 7
        End If
        Auswertung.Owner = MainWindow.GetInstance
        ' The dialog receives both limits and the six flags from the last checks.
        Auswertung.Init(du1Max, du2Max, Randbedingungen(1), Randbedingungen(2), Randbedingungen(3), Randbedingungen(4), Randbedingungen(5), Randbedingungen(6))

        Auswertung.ShowDialog()
    End Sub

    'Ausgabe Randbedingungen
    Private Sub RandErgebnisse()
        Dim RandbedingungenDialog As New RandbedingungDialog
        RandbedingungenDialog.Owner = MainWindow.GetInstance
        ' Passes the current state of all six flags.
        RandbedingungenDialog.Init(Randbedingungen(1), Randbedingungen(2), Randbedingungen(3), Randbedingungen(4), Randbedingungen(5), Randbedingungen(6))

        RandbedingungenDialog.ShowDialog()
    End Sub

    'Erläuterindialog starten
    Private Sub Erlaeuterung_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Erlaeuterung.Click
        Dim ErlaeuterungDialog As New Erlaeuterung
        ErlaeuterungDialog.Owner = MainWindow.GetInstance
        ErlaeuterungDialog.Init()
        ErlaeuterungDialog.ShowDialog()
    End Sub

    'Berechnungsformeln ausgeben
    Private Sub Formeln_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Formeln.Click
        Dim FormelnDialog As New Formeln

        ' Recalculates first so the values handed to the formula dialog match the current
        ' displays.
        BerechnungStarten()
        FormelnDialog.Owner = MainWindow.GetInstance
        If Phase = "1-phasig" Then
            ''1-phasiger Spannungsfall
            FormelnDialog.Init(Phase, du1Max, du2Max, Anzeige_IN1.Value, Anzeige_IN2_2.Value, L1Kappa, L2Kappa, Anzeige_QL1.Value, Anzeige_QL2_2.Value, Anzeige_RL1.Value, Anzeige_RL2_2.Value, Anzeige_V2.Value, L1max, L2max, Strom, du1, du2, VerbSpannung)
        Else
            ''3-phasiger Spannungsfall
            FormelnDialog.Init(Phase, du1Max, du2Max, Anzeige_IN1.Value, Anzeige_IN2_3.Value, L1Kappa, L2Kappa, Anzeige_QL1.Value, Anzeige_QL2_3.Value, Anzeige_RL1.Value, Anzeige_RL2_3.Value, Anzeige_V3.Value, L1max, L2max, Strom, du1, du2, VerbSpannung)

        End If
        FormelnDialog.ShowDialog()
    End Sub

    'Leitungsquerschnitt entsprechend gewähleten Wert übergeben
    Private Sub Leitungsbelastbarkeit(ByVal R1Q As Double, ByVal R2Q As Double)
        ' Matches the cross-section exactly against fixed values. A cross-section that is not
        ' listed leaves R1Belastung at its previous value, which is 0 before any match.
        Select Case R1Q
            Case 1.5
                R1Belastung = 17.5
            Case 2.5
                R1Belastung = 24
            Case 4
                R1Belastung = 32
            Case 6
                R1Belastung = 41
            Case 10
                R1Belastung = 57
            Case 16
                R1Belastung = 76
            Case 25
                R1Belastung = 96
            Case 35
                R1Belastung = 119
            Case 50
                R1Belastung = 144
            Case 70
                R1Belastung = 184
            Case 95
                R1Belastung = 223
            Case 120
                R1Belastung = 259
            Case 150
                R1Belastung = 299
            Case 185
                R1Belastung = 341
            Case 240
                R1Belastung = 403
        End Select
        ' The branch table depends on the mode, and its single-phase capacities are higher. For
        ' example, 2.5 gives 27 in single-phase mode and 24 in three-phase mode.
        If Phase = "1-phasig" Then
            ''1-phasiger Spannungsfall
            Select Case R2Q
                Case 0.75
                    R2Belastung = 6
                Case 1
                    R2Belastung = 10
                Case 1.5
                    R2Belastung = 19.5
                Case 2.5
                    R2Belastung = 27
                Case 4
                    R2Belastung = 36
                Case 6
                    R2Belastung = 46
                Case 10
                    R2Belastung = 63
                Case 16
                    R2Belastung = 85
                Case 25
                    R2Belastung = 112
                Case 35
                    R2Belastung = 138
                Case 50
                    R2Belastung = 168
                Case 70
                    R2Belastung = 213
                Case 95
                    R2Belastung = 258
                Case 120
                    R2Belastung = 299
                Case 150
                    R2Belastung = 344
                Case 185
                    R2Belastung = 392
                Case 240
                    R2Belastung = 461
            End Select
        Else
            ''3-phasiger Spannungsfall
            Select Case R2Q
                Case 0.75
                    R2Belastung = 5
                Case 1
                    R2Belastung = 9
                Case 1.5
                    R2Belastung = 17.5
                Case 2.5
                    R2Belastung = 24
                Case 4
                    R2Belastung = 32
                Case 6
                    R2Belastung = 41
                Case 10
                    R2Belastung = 57
                Case 16
                    R2Belastung = 76
                Case 25
                    R2Belastung = 96
                Case 35
                    R2Belastung = 119
                Case 50
                    R2Belastung = 144
                Case 70
                    R2Belastung = 184
                Case 95
                    R2Belastung = 223
                Case 120
                    R2Belastung = 259
                Case 150
                    R2Belastung = 299
                Case 185
                    R2Belastung = 341
                Case 240
                    R2Belastung = 403
            End Select
        End If
    End Sub

    'Überprüfen ob entsprechende Kapale dan Anforderungen genügen
    Private Sub PruefeLeitungen()
        If Phase = "1-phasig" Then
            Leitungsbelastbarkeit(Anzeige_QL1.Value, Anzeige_QL2_2.Value)
        Else
            Leitungsbelastbarkeit(Anzeige_QL1.Value, Anzeige_QL2_3.Value)
        End If

        ' L1max and L2max come from the last BerechnungStarten, which runs before this check (the
        ' dialogs' setters start it through clsMain.UpdateSystem). Both are zero before the first
        ' calculation, so any positive length sets the flag.
        If Anzeige_LL1.Value > L1max Then
            Randbedingungen(4) = True
        Else
            Randbedingungen(4) = False
        End If

        ' Flag 1 is set when the feeder fuse exceeds the feeder cable capacity. For example, QL1 =
        ' 2.5 gives 24, so IN1 = 32 sets the flag.
        If Anzeige_IN1.Value > R1Belastung Then
            Randbedingungen(1) = True
        Else
            Randbedingungen(1) = False
        End If

        ' Flags 5 and 2 are the branch-side counterparts of flags 4 and 1, read from the branch
        ' controls of the active mode.
        If Phase = "1-phasig" Then
            If Anzeige_LL2_2.Value > L2max Then
                Randbedingungen(5) = True
            Else
                Randbedingungen(5) = False
            End If

            If Anzeige_IN2_2.Value > R2Belastung Then
                Randbedingungen(2) = True
            Else
                Randbedingungen(2) = False
            End If
        Else
            If Anzeige_LL2_3.Value > L2max Then
                Randbedingungen(5) = True
            Else
                Randbedingungen(5) = False
            End If

            If Anzeige_IN2_3.Value > R2Belastung Then
                Randbedingungen(2) = True
            Else
                Randbedingungen(2) = False
            End If
        End If
    End Sub

    'Überprüfung ob Verbraucher sich innerhalb dert Sicherungsbelastbarkeit befinden
    Private Sub PruefeVerbraucher()
        If Phase = "1-phasig" Then
            ' Flag 6 is set if the consumer value exceeds either the feeder or the branch SN
            ' display. Equality does not set it.
            If Anzeige_V2.Value > Anzeige_SN1.Value Or Anzeige_V2.Value > Anzeige_SN2_2.Value Then
                Randbedingungen(6) = True
            Else
                Randbedingungen(6) = False
            End If
        Else
            If Anzeige_V3.Value > Anzeige_SN1.Value Or Anzeige_V3.Value > Anzeige_SN2_3.Value Then
                Randbedingungen(6) = True
            Else
                Randbedingungen(6) = False
            End If
        End If
    End Sub

    'Überprüfung ob Überlastungssicherungen innerhalb der Grenzen liegen
    Private Sub PruefeSicherungen()
        If Phase = "1-phasig" Then
            ' Flag 3 is set when the feeder fuse is rated below the branch fuse. Equal ratings
            ' leave it clear.
            If Anzeige_IN1.Value < Anzeige_IN2_2.Value Then
                Randbedingungen(3) = True
            Else
                Randbedingungen(3) = False
            End If
        Else
            If Anzeige_IN1.Value < Anzeige_IN2_3.Value Then
                Randbedingungen(3) = True
            Else
                Randbedingungen(3) = False
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' One-shot guard for the start texts in Netzbild_LayoutUpdated.
    ''' </summary>
    Private blnStart As Boolean = True
    ''' <summary>
    ''' Voltage drops in percent for the feeder and the branch, limited so that their sum stays at
    ''' or below 100.
    ''' </summary>
    Private du1 As Double
    Private du2 As Double
    ''' <summary>
    ''' Feeder drop limit, chosen in BerechnungStarten from the load; it stays 0 until the first
    ''' calculation.
    ''' </summary>
    Private du1Max As Double
    ''' <summary>
    ''' Branch drop limit of 3 used in L2max and in the result classification.
    ''' </summary>
    Private du2Max As Double = 3
    ''' <summary>
    ''' Maximum cable lengths in metres. PruefeLeitungen compares the displayed lengths against
    ''' them.
    ''' </summary>
    Private L1max As Double
    Private L2max As Double
    ''' <summary>
    ''' Current from the last calculation, capped at the branch fuse rating.
    ''' </summary>
    Private Strom As Double
    Private VerbSpannung As Double = 226
    Private Messintrumente As clsMessinstrumente
    ''' <summary>
    ''' Condition flags filled by the check methods. The feeder cable uses 1 and 4, the branch cable
    ''' 2 and 5, fuse order 3 and consumer load 6.
    ''' </summary>
    Private Randbedingungen(6) As Boolean
    ''' <summary>
    ''' Cable capacities looked up from the cross-sections in Leitungsbelastbarkeit.
    ''' </summary>
    Private R1Belastung As Double
    Private R2Belastung As Double
    ''' <summary>
    ''' Conductivity factors: 56 for "Kupfer" and 35 for anything else.
    ''' </summary>
    Private L1Kappa As Double
    Private L2Kappa As Double
    ''' <summary>
    ''' Holds "1-phasig" or "3-phasig". RefreshData and the calculation and check methods branch on
    ''' it, and it is public so other code can read or set it.
    ''' </summary>
    Public Phase As String

    Private Sub Anzeige_RL1_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Anzeige_RL1.Loaded

    End Sub
End Class
