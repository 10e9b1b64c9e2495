' Drives three gauge controls that show touch voltage, fault voltage and body current from a
' computed circuit result. The constructor stores the three instruments, and Init sets their
' localized titles, symbols and units. AnzeigeAnpassen runs after each calculation; for every
' gauge it clears the coloured bands, chooses a scale, adds new bands and sets the value. A NaN
' result leaves the instrument value empty and the pointer at 0. For body current, the scale and
' unit depend on the size of the current, and the band limits depend on the trip time from the
' evaluation.
Imports InstromKernel
Imports WPFControls

Public Class clsMessinstrumente

    ''' <summary>
    ''' Assigned only in the constructor. Init and the update methods assume none of them is
    ''' Nothing.
    ''' </summary>
    Dim UB_Messgeraet As MesswertInstrument
    Dim IK_Messgeraet As MesswertInstrument
    Dim UF_Messgeraet As MesswertInstrument

    Sub New(UB_Messgeraet As MesswertInstrument, IK_Messgeraet As MesswertInstrument, UF_Messgeraet As MesswertInstrument)
        Me.UB_Messgeraet = UB_Messgeraet
        Me.IK_Messgeraet = IK_Messgeraet
        Me.UF_Messgeraet = UF_Messgeraet
    End Sub

    ''' <summary>
    ''' Sets only labels and units. Scales and bands come from AnzeigeAnpassen, so this has to run
    ''' once as well.
    ''' </summary>
    Sub Init(Resourcen As InstromKernel.clsResourcen)

        With Me.UB_Messgeraet
            .Titel.Text = Resourcen.Text("Berührungsspannung")
            .Kennung1.Text = "U"
            .Kennung2.Text = Resourcen.Text("Var_Subscript_Beruehrung")
            .MesswertAnzeigeBogen.Title = "V"
        End With

        With Me.UF_Messgeraet
            .Titel.Text = Resourcen.Text("Fehlerspannung")
            .Kennung1.Text = "U"
            .Kennung2.Text = Resourcen.Text("Var_Subscript_Fehlerstrom")
            .MesswertAnzeigeBogen.Title = "V"
        End With

        With Me.IK_Messgeraet
            .Titel.Text = Resourcen.Text("Körperstrom")
            .Kennung1.Text = "I"
            .Kennung2.Text = Resourcen.Text("Var_Subscript_Koerper")
            .MesswertAnzeigeBogen.Title = "mA"
        End With

    End Sub

    Private Sub UB_AnzeigeAnpassen(ESB As clsESB)

        With Me.UB_Messgeraet.MesswertAnzeigeBogen

            ' Without clearing, every update would add more bands on top of the old ones.
            .Messbereiche.Clear()

            If Double.IsNaN(ESB.U_B) Then
                .Messbereiche.Add(New Messbereich(0, 50, KFI.clsWirkungsbereich.Bereich1_Brush))
                .Messbereiche.Add(New Messbereich(50, 60, KFI.clsWirkungsbereich.Bereich4_Brush))
                .MaxValue = 60
                .IntervalSmall = 2
                .IntervalLarge = 10
                .IntervalNumber = 10
                .FontSizeTitle = 12
                .Value = 0
                ' The instrument value becomes empty while the pointer sits at 0, so no reading is
                ' shown.
                Me.UB_Messgeraet.Value = Nothing
            Else
                ' Above 60 V the scale widens to 0–250 V and the lower band ends at 40. For
                ' example, 80 V takes this branch, while 45 V stays on the 0–60 scale.
                If ESB.U_B > 60 Then
                    .Messbereiche.Add(New Messbereich(0, 40, KFI.clsWirkungsbereich.Bereich1_Brush))
                    .Messbereiche.Add(New Messbereich(40, 250, KFI.clsWirkungsbereich.Bereich4_Brush))
                    .MaxValue = 250
                    .IntervalSmall = 10
                    .IntervalLarge = 50
                    .IntervalNumber = 50
                Else
                    .Messbereiche.Add(New Messbereich(0, 50, KFI.clsWirkungsbereich.Bereich1_Brush))
                    .Messbereiche.Add(New Messbereich(50, 60, KFI.clsWirkungsbereich.Bereich4_Brush))
                    .MaxValue = 60
                    .IntervalSmall = 2
                    .IntervalLarge = 10
                    .IntervalNumber = 10
                End If
                ' The pointer gets the magnitude, and the instrument value keeps the sign.
                .Value = Math.Abs(ESB.U_B)
                Me.UB_Messgeraet.Value = ESB.U_B
            End If

        End With

    End Sub

    Private Sub IK_AnzeigeAnpassen(ESB As clsESB, Auswertung As clsAuswertung)

        With Me.IK_Messgeraet.MesswertAnzeigeBogen

            .Messbereiche.Clear()

            Dim Bereich_Min As Double
            Dim Bereich_Max As Double
            Dim aMediaBrush As System.Windows.Media.Brush

            ' In this case no bands are added, so the dial stays empty apart from the scale.
            If Double.IsNaN(ESB.I_K) Then
                .MaxValue = 250
                .IntervalSmall = 10
                .IntervalLarge = 50
                .IntervalNumber = 50
                .Title = "mA"
                .FontSizeTitle = 12
                .Value = 0
                Me.IK_Messgeraet.Value = Nothing
            Else
                ' I_K is in amperes. For example, 0.03 A fails the first test and passes the
                ' second, giving a 0–50 mA scale and a value of 30.
                If ESB.I_K <= 0.01 Then '10mA
                    .MaxValue = 10
                    .IntervalLarge = 2
                    .IntervalNumber = 2
                    .IntervalSmall = 0.5
                    .Title = "mA"
                    Me.IK_Messgeraet.Value = ESB.I_K * 1000
                    .ExtraTextSpace = 0
                ElseIf ESB.I_K <= 0.05 Then
                    .MaxValue = 50
                    .IntervalLarge = 10
                    .IntervalNumber = 10
                    .IntervalSmall = 2
                    .Title = "mA"
                    Me.IK_Messgeraet.Value = ESB.I_K * 1000
                    .ExtraTextSpace = 0
                ElseIf ESB.I_K <= 0.25 Then
                    .MaxValue = 250
                    .IntervalLarge = 50 '50mA
                    .IntervalSmall = 10
                    .IntervalNumber = 50
                    .Title = "mA"
                    Me.IK_Messgeraet.Value = ESB.I_K * 1000
                    .ExtraTextSpace = 0
                Else
                    .MaxValue = 5
                    .IntervalLarge = 1
                    .IntervalNumber = 1
                    .IntervalSmall = 0.2
                    .Title = "A"
                    Me.IK_Messgeraet.Value = ESB.I_K
                    .ExtraTextSpace = 2
                End If

                aMediaBrush = Nothing

                For i As Integer = 1 To 4

                    ' When the trip time is undefined or infinite, 10000 is used in place of Ta
                    ' when Bereich_Min and Bereich_Max are filled for band i.
                    If Auswertung.Abschaltzeit_Ta = Schutz.clsSchutzkennlinie.enmAbschaltzeit.Undefiniert OrElse Auswertung.Abschaltzeit_Ta = Schutz.clsSchutzkennlinie.enmAbschaltzeit.unendliche_Zeit Then
                        KFI.clsWirkungsbereich.GetI_Bereich(i, 10000, Bereich_Min, Bereich_Max)
                    Else
                        KFI.clsWirkungsbereich.GetI_Bereich(i, Auswertung.Ta, Bereich_Min, Bereich_Max)
                    End If

                    Select Case i
                        Case 1
                            aMediaBrush = KFI.clsWirkungsbereich.Bereich1_Brush
                        Case 2
                            aMediaBrush = KFI.clsWirkungsbereich.Bereich2_Brush
                        Case 3
                            aMediaBrush = KFI.clsWirkungsbereich.Bereich3_Brush
                        Case 4
                            aMediaBrush = KFI.clsWirkungsbereich.Bereich4_Brush
                    End Select

                    ' Uses the same 0.25 A limit as the unit choice above, so the band limits end
                    ' up in the dial's unit. If one limit changes, the other must change too.
                    If ESB.I_K <= 0.25 Then
                        Bereich_Min *= 1000
                        Bereich_Max *= 1000
                    End If

                    ' Bands that start above the end of the scale are dropped, and the rest are
                    ' cut off at MaxValue.
                    If Bereich_Min <= .MaxValue Then
                        .Messbereiche.Add(New Messbereich(Bereich_Min, Math.Min(Bereich_Max, .MaxValue), aMediaBrush))
                    End If
                Next

                ' Reuses the value set in the chosen branch, so the pointer is in the same unit
                ' (mA or A) as the scale.
                .Value = Math.Abs(CDbl(Me.IK_Messgeraet.Value))
            End If

        End With

    End Sub

    ''' <summary>
    ''' The scale and bands are fixed; only the value depends on the result.
    ''' </summary>
    Private Sub UF_AnzeigeAnpassen(ESB As clsESB)

        With Me.UF_Messgeraet.MesswertAnzeigeBogen

            .Messbereiche.Clear()
            .Messbereiche.Add(New Messbereich(0, 50, KFI.clsWirkungsbereich.Bereich1_Brush))
            .Messbereiche.Add(New Messbereich(50, 250, KFI.clsWirkungsbereich.Bereich4_Brush))
            .MaxValue = 250
            .IntervalSmall = 10
            .IntervalLarge = 50
            .IntervalNumber = 50
            .Title = "V"
            .FontSizeTitle = 12

            If Double.IsNaN(ESB.U_F) Then
                Me.UF_Messgeraet.Value = Nothing
                .Value = 0
            Else
                .Value = Math.Abs(ESB.U_F)
                Me.UF_Messgeraet.Value = ESB.U_F
            End If
        End With

    End Sub

    ''' <summary>
    ''' The three updates do not depend on each other. Only the body-current gauge needs the
    ''' evaluation, for its trip time.
    ''' </summary>
    Sub AnzeigeAnpassen(ESB As clsESB, Auswertung As clsAuswertung)

        UB_AnzeigeAnpassen(ESB)
        UF_AnzeigeAnpassen(ESB)
        IK_AnzeigeAnpassen(ESB, Auswertung)

    End Sub

End Class
