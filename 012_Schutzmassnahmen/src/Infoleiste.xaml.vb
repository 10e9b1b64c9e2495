' Fills an information bar from the computed network state and its evaluation. RefreshData picks a
' verdict, a tripping-device text, and a body-current effect text with its colour, and it shows or
' hides the fault-current and switch-off-time measurements. InitResource must run first, because
' every message is looked up through the stored resource object, and a call on Nothing would
' throw. The four results are written to the display together at the end.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports WPFControls
Imports InstromKernel
Imports Schutz

Public Class InfoLeiste

    ''' <summary>
    ''' When tripping is immediate, this value is shown with a "&lt;" sign as the upper bound, since
    ''' no actual time is used in that case.
    ''' </summary>
    Private Ta_min As Double = 0.01          ' die sofortige Abschaltung '0.01 wird angenommen
    Private Resourcen As clsResourcen


    Public Sub InitResource(Resourcen As clsResourcen)
        Me.Resourcen = Resourcen

        Messwert_IF.K2 = Resourcen.Text("Var_Subscript_Fehlerstrom")
    End Sub

    Public Sub RefreshData(ESB As clsESB, Auswertung As clsAuswertung)

        Dim color As System.Windows.Media.Color
        Dim Ausloesung As String = Nothing
        Dim Fazit As String
        Dim Schaden As String = Nothing
        With Auswertung
            ' Init (no fault current) hides both measurements; the message then depends only on
            ' the fault flags, with both faults outside an IT network not treated.
            If .Abschaltzeit_Ta = clsSchutzkennlinie.enmAbschaltzeit.Init Then
                Messwert_IF.Visibility = Windows.Visibility.Collapsed
                Messwert_tA.Visibility = Windows.Visibility.Collapsed
                Ausloesung = ""
                If ESB_Base.FehlerA AndAlso ESB_Base.FehlerB AndAlso ESB_Base.NetzsystemTyp <> clsNetzsystem.enumTyp.IT Then
                    Fazit = Resourcen.Text("Dieser Fall wird nicht betrachtet")
                ElseIf Not esb_base.FehlerA AndAlso Not esb_base.FehlerB Then
                    Fazit = Resourcen.Text("Fehlersituation einstellen")
                Else
                    Fazit = Resourcen.Text("Fehler")
                End If

                Schaden = ""
                color = Colors.Black

            Else
                'zuerst muss bestimmt werden, ob die Überstromschutzeinrichtung auslöst,
                ' Prüfen, ob Schutzkennlinie überhallt geht
                ' prüfen Abhängig von der Ausfealll

                'Entspricht unendlich

                Messwert_IF.Value = ESB.I_F
                ' With no tripping, the time is shown as the string ∞. The other branches set
                ' ValueString to Nothing before assigning the numeric Value.
                If .Abschaltzeit_Ta = clsSchutzkennlinie.enmAbschaltzeit.Keine_Ausloesung Then
                    Messwert_tA.OperatorChar = "="
                    Messwert_tA.ValueString = "∞"
                ElseIf .Abschaltzeit_Ta = clsSchutzkennlinie.enmAbschaltzeit.Sofortausloesung Then
                    Messwert_tA.ValueString = Nothing
                    Messwert_tA.OperatorChar = "<"
                    Messwert_tA.Value = Ta_min

                Else
                    Messwert_tA.ValueString = Nothing
                    Messwert_tA.OperatorChar = "="
                    Messwert_tA.Value = .Ta
                End If


                ' This is the default verdict. It is replaced only when a device trips and Ta does
                ' not exceed Tmin_max: for example, Ta 0.2 with Tmin_max 0.4 passes, while Ta 0.5
                ' fails.
                Fazit = Resourcen.Text("Abschaltbedingung nicht erfüllt")

                'überstromschutzeinrichtung löst nich aus
                If .Abschaltzeit_Ta = clsSchutzkennlinie.enmAbschaltzeit.Keine_Ausloesung Then
                    Ausloesung = Resourcen.Text("Überstromschutzeinrichtung löst nicht aus")
                Else
                    ' A device name other than the four listed leaves Ausloesung as Nothing.
                    Select Case .AusloesenderSchutzorgan
                        Case "I8"
                            Ausloesung = Resourcen.Text("Anschlussüberstromunterbrecher löst aus")
                        Case "FI"

                            Ausloesung = Resourcen.Text("FI-Schutzschalter löst aus")
                        Case "I13a", "I13b"
                            Ausloesung = Resourcen.Text("Verbraucherüberstromunterbrecher löst aus")
                    End Select
                    If .Ta <= .Tmin_max Then
                        Fazit = Resourcen.Text("Abschaltbedingung erfüllt")
                    End If
                End If

                ' Ranges 01 and 1 share the same text. An unlisted range leaves Schaden as Nothing
                ' and color at its default, which has all four channels zero, so it is
                ' transparent.
                Select Case .KoerperstromBereich
                    Case ESB_Base.enmKoerperstrombereich.Koerperstrombereich_01, ESB_Base.enmKoerperstrombereich.Koerperstrombereich_1
                        Schaden = Resourcen.Text("keine Auswirkung")
                        color = Colors.Green
                    Case ESB_Base.enmKoerperstrombereich.Koerperstrombereich_2
                        Schaden = Resourcen.Text("keine physiologische Auswirkung")
                        color = Colors.Blue

                    Case ESB_Base.enmKoerperstrombereich.Koerperstrombereich_3
                        Schaden = Resourcen.Text("Blutdrucksteigerung, Muskelverkrampfung, Atemnot")
                        color = Colors.Orange

                    Case ESB_Base.enmKoerperstrombereich.Koerperstrombereich_4
                        Schaden = Resourcen.Text("Herzkammerflimmern")
                        color = Colors.Red
                End Select

                Messwert_IF.Visibility = Windows.Visibility.Visible
                Messwert_tA.Visibility = Windows.Visibility.Visible

            End If
        End With


        ' Fazit is assigned on every path, whereas Ausloesung and Schaden can still be Nothing
        ' here.
        txtFazit.Text = Fazit
        txtAusloesung.Text = Ausloesung
        txtSchaden.Text = Schaden
        txtSchaden.Foreground = New SolidColorBrush(color)
    End Sub


End Class
