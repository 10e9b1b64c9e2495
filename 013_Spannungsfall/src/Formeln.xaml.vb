''' <summary>
''' Formeln is a window that displays the numbers of a calculation and performs none of it itself.
''' Init writes each given value into a text element as "= " plus the number, formatted to a fixed
''' number of decimals. The phase string picks which of two matching sets of formula elements is
''' shown and which constant strings the formula parts receive. pbOk_Click only closes the window,
''' so the window shows whatever the last Init call wrote.
''' </summary>
Public Class Formeln
    Public Sub Init(ByVal Phase As String, ByVal du1max As Double, ByVal du2max As Double, ByVal InHaupt As Double, _
                    ByVal InStrom As Double, ByVal KappaHaupt As Double, ByVal KappaStrom As Double, ByVal QHaupt As Double, _
                    ByVal QStrom As Double, ByVal RHaupt As Double, ByVal RStrom As Double, ByVal Leistung As Double, _
                    ByVal l1max As Double, ByVal l2max As Double, ByVal Strom As Double, ByVal deltau1 As Double, _
                    ByVal deltau2 As Double, ByVal Uverb As Double)
        ' Maximum voltage drops keep two decimals, rated currents and Kappa values are rounded to
        ' whole numbers, and the R values keep four decimals.
        deltau1max.Text = "= " & Format(du1max, "0.00")
        deltau2max.Text = "= " & Format(du2max, "0.00")
        In1.Text = "= " & Format(InHaupt, "0")
        In2.Text = "= " & Format(InStrom, "0")
        Kappa1.Text = "= " & Format(KappaHaupt, "0")
        Kappa2.Text = "= " & Format(KappaStrom, "0")
        ' With "0.#" a second decimal is rounded away, so a cross-section of 2.54 is shown as "=
        ' 2.5".
        Q1.Text = "= " & Format(QHaupt, "0.#")
        Q2.Text = "= " & Format(QStrom, "0.#")
        R1.Text = "= " & Format(RHaupt, "0.0000")
        R2.Text = "= " & Format(RStrom, "0.0000")
        ' Leistung is divided by 1000 before formatting, so 5500 is displayed as "= 5.5".
        Sverb.Text = "= " & Format((Leistung / 1000), "0.#")
        ' Only the exact text "1-phasig" selects this branch; any other value, including Nothing,
        ' falls through to the Else branch.
        If Phase = "1-phasig" Then
            ' The Else branch assigns the same K1/K2 members, with "1" and "173" instead of "2"
            ' and "200". A later Init call with the other phase therefore overwrites every string
            ' set here.
            Spannung_l2max.K2 = "2"
            Faktor_l2max.K1 = "200"

            ' Each branch shows one group of elements and collapses its counterpart, so only one
            ' variant of each formula is ever visible. Collapsed rather than Hidden means the
            ' hidden group also takes up no layout space.
            Strom_ein_U.Visibility = Windows.Visibility.Visible
            Strom_ein_R.Visibility = Windows.Visibility.Visible
            Strom_ein_R2.Visibility = Windows.Visibility.Visible
            Strom_ein_Faktor.Visibility = Windows.Visibility.Visible
            Strom_ein_ex.Visibility = Windows.Visibility.Visible

            Strom_drei_U.Visibility = Windows.Visibility.Collapsed
            Strom_drei_U2.Visibility = Windows.Visibility.Collapsed
            Strom_drei_R.Visibility = Windows.Visibility.Collapsed
            Strom_drei_R2.Visibility = Windows.Visibility.Collapsed
            Strom_drei_Faktor.Visibility = Windows.Visibility.Collapsed
            Strom_drei_ex.Visibility = Windows.Visibility.Collapsed
            Spannung_deltau1.K2 = "2"
            Faktor_delta_ul1.K1 = "200"
            Spannung_deltau2.K2 = "2"
            Faktor_delta_ul2.K1 = "200"

            einU.Visibility = Windows.Visibility.Visible
            einEx.Visibility = Windows.Visibility.Visible
            einI.Visibility = Windows.Visibility.Visible
            einLine.Visibility = Windows.Visibility.Visible
            einS.Visibility = Windows.Visibility.Visible

            dreiU.Visibility = Windows.Visibility.Collapsed
            dreiEx.Visibility = Windows.Visibility.Collapsed
            dreiI.Visibility = Windows.Visibility.Collapsed
            dreiLine.Visibility = Windows.Visibility.Collapsed
            dreiS.Visibility = Windows.Visibility.Collapsed
        Else
            Spannung_l2max.K2 = "1"
            Faktor_l2max.K1 = "173"

            Strom_ein_U.Visibility = Windows.Visibility.Collapsed
            Strom_ein_R.Visibility = Windows.Visibility.Collapsed
            Strom_ein_R2.Visibility = Windows.Visibility.Collapsed
            Strom_ein_Faktor.Visibility = Windows.Visibility.Collapsed
            Strom_ein_ex.Visibility = Windows.Visibility.Collapsed

            Strom_drei_U.Visibility = Windows.Visibility.Visible
            Strom_drei_U2.Visibility = Windows.Visibility.Visible
            Strom_drei_R.Visibility = Windows.Visibility.Visible
            Strom_drei_R2.Visibility = Windows.Visibility.Visible
            Strom_drei_Faktor.Visibility = Windows.Visibility.Visible
            Strom_drei_ex.Visibility = Windows.Visibility.Visible
            Spannung_deltau1.K2 = "1"
            Faktor_delta_ul1.K1 = "173"
            Spannung_deltau2.K2 = "1"
            Faktor_delta_ul2.K1 = "173"

            einU.Visibility = Windows.Visibility.Collapsed
            einEx.Visibility = Windows.Visibility.Collapsed
            einI.Visibility = Windows.Visibility.Collapsed
            einLine.Visibility = Windows.Visibility.Collapsed
            einS.Visibility = Windows.Visibility.Collapsed

            dreiU.Visibility = Windows.Visibility.Visible
            dreiEx.Visibility = Windows.Visibility.Visible
            dreiI.Visibility = Windows.Visibility.Visible
            dreiLine.Visibility = Windows.Visibility.Visible
            dreiS.Visibility = Windows.Visibility.Visible
        End If
        ' Unlike the input values above, results get a unit suffix, and "0.0" rounds to one
        ' decimal, so a length of 12.34 becomes "= 12.3 m".
        Ergl1max.Text = "= " & Format(l1max, "0.0") & " m"
        Ergl2max.Text = "= " & Format(l2max, "0.0") & " m"
        ErgI.Text = "= " & Format(Strom, "0.0") & " A"
        ' Voltage drop results keep two decimals before the percent sign, e.g. 3.456 becomes "=
        ' 3.46 %".
        Ergdeltau1.Text = "= " & Format(deltau1, "0.00") & " %"
        Ergdeltau2.Text = "= " & Format(deltau2, "0.00") & " %"
        ErgU.Text = "= " & Format(Uverb, "0.0") & " V"
    End Sub
    ''' <summary>
    ''' Closing the window returns nothing to the caller; the window only ever displays values.
    ''' </summary>
    Private Sub pbOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles pbOk.Click
        Me.Close()
    End Sub
End Class
