Imports System.Windows
Imports System.ComponentModel

Partial Public Class ErgebnisDialog
    ''' <summary>
    ''' Indices 1 to 6 hold rb1 to rb6; index 0 is never set or read.
    ''' </summary>
    Dim Randbedingungen(6) As Boolean

    ''' <summary>
    ''' InitializeComponent creates the named elements from the XAML, so Init can only be called
    ''' after this constructor has run.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

#Region "Form Initialisation"
    ''' <summary>
    ''' Call before ShowDialog. Values of clsMain.SpgfallErgebnis other than 0 to 7 change no
    ''' visibility, so every row keeps its XAML state with empty index texts.
    ''' </summary>
    Public Sub Init(ByVal du1max As Double, ByVal du2max As Double, ByVal rb1 As Boolean, ByVal rb2 As Boolean, _
                    ByVal rb3 As Boolean, ByVal rb4 As Boolean, ByVal rb5 As Boolean, ByVal rb6 As Boolean)

        ' 0 shows only the message; 1 shows case 1; 2 shows cases 1 and 2; 3 adds row 3 to both; 4
        ' shows case 2 alone; 5 shows case 2 plus row 3; 6 shows case 1 plus row 3; 7 row 3 alone.
        Select Case clsMain.SpgfallErgebnis
            ' Each of cases 0 to 7 sets all eleven result elements explicitly. A later Init call
            ' with another value therefore fully replaces the earlier visibility state.
            Case 0
                Ergebnis0.Visibility = Windows.Visibility.Visible
                Ergebnis1.Visibility = Windows.Visibility.Collapsed
                Ergebnis1_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis1_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis1_2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis3.Visibility = Windows.Visibility.Collapsed
                Ergebnis3_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis3_2_Index.Visibility = Windows.Visibility.Collapsed
            ' Only du1max is used here; du2max is ignored because row 2 is collapsed.
            Case 1
                Ergebnis0.Visibility = Windows.Visibility.Collapsed
                Ergebnis1.Visibility = Windows.Visibility.Visible
                Ergebnis1_Index.Visibility = Windows.Visibility.Visible
                Ergebnis1_2.Visibility = Windows.Visibility.Visible
                Ergebnis1_2_Index.Visibility = Windows.Visibility.Visible
                ' The same case number goes into both index texts, one beside the heading row and
                ' one beside the Δul line, so the two always agree.
                Ergebnis1_Index.Text = "1"
                ' "0.00" rounds to two places using the current culture, e.g. 3.456 becomes "Δul
                ' max 3.46 %", or "3,46" under a German culture.
                Ergebnis1_2.Text = "Δul   max " & Format(du1max, "0.00") & " %"
                Ergebnis1_2_Index.Text = "1"
                Ergebnis2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis3.Visibility = Windows.Visibility.Collapsed
                Ergebnis3_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis3_2_Index.Visibility = Windows.Visibility.Collapsed
            ' Row 1 is filled exactly as in case 1, then row 2 from du2max. For example, du1max
            ' 2.5 and du2max 4.1 give "Δul   max 2.50 %" and "Δul   max 4.10 %".
            Case 2
                Ergebnis0.Visibility = Windows.Visibility.Collapsed
                Ergebnis1.Visibility = Windows.Visibility.Visible
                Ergebnis1_Index.Visibility = Windows.Visibility.Visible
                Ergebnis1_2.Visibility = Windows.Visibility.Visible
                Ergebnis1_2_Index.Visibility = Windows.Visibility.Visible
                Ergebnis1_Index.Text = "1"
                Ergebnis1_2.Text = "Δul   max " & Format(du1max, "0.00") & " %"
                Ergebnis1_2_Index.Text = "1"
                Ergebnis2.Visibility = Windows.Visibility.Visible
                Ergebnis2_Index.Visibility = Windows.Visibility.Visible
                Ergebnis2_2.Visibility = Windows.Visibility.Visible
                Ergebnis2_2_Index.Visibility = Windows.Visibility.Visible
                Ergebnis2_Index.Text = "2"
                Ergebnis2_2.Text = "Δul   max " & Format(du2max, "0.00") & " %"
                Ergebnis2_2_Index.Text = "2"
                Ergebnis3.Visibility = Windows.Visibility.Collapsed
                Ergebnis3_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis3_2_Index.Visibility = Windows.Visibility.Collapsed
            ' Row 3 gets visibility only and no text, so its index and wording come from the XAML.
            Case 3
                Ergebnis0.Visibility = Windows.Visibility.Collapsed
                Ergebnis1.Visibility = Windows.Visibility.Visible
                Ergebnis1_Index.Visibility = Windows.Visibility.Visible
                Ergebnis1_2.Visibility = Windows.Visibility.Visible
                Ergebnis1_2_Index.Visibility = Windows.Visibility.Visible
                Ergebnis1_Index.Text = "1"
                Ergebnis1_2.Text = "Δul   max " & Format(du1max, "0.00") & " %"
                Ergebnis1_2_Index.Text = "1"
                Ergebnis2.Visibility = Windows.Visibility.Visible
                Ergebnis2_Index.Visibility = Windows.Visibility.Visible
                Ergebnis2_2.Visibility = Windows.Visibility.Visible
                Ergebnis2_2_Index.Visibility = Windows.Visibility.Visible
                Ergebnis2_Index.Text = "2"
                Ergebnis2_2.Text = "Δul   max " & Format(du2max, "0.00") & " %"
                Ergebnis2_2_Index.Text = "2"
                Ergebnis3.Visibility = Windows.Visibility.Visible
                Ergebnis3_2.Visibility = Windows.Visibility.Visible
                Ergebnis3_2_Index.Visibility = Windows.Visibility.Visible
            ' Row 1's visibility is set exactly as in cases 1 to 3; only its texts differ.
            Case 4
                Ergebnis0.Visibility = Windows.Visibility.Collapsed
                Ergebnis1.Visibility = Windows.Visibility.Visible
                Ergebnis1_Index.Visibility = Windows.Visibility.Visible
                Ergebnis1_2.Visibility = Windows.Visibility.Visible
                Ergebnis1_2_Index.Visibility = Windows.Visibility.Visible
                ' Cases 4 and 5 reuse row 1 for case 2, so the index reads "2" and du1max is not
                ' shown.
                Ergebnis1_Index.Text = "2"
                ' With du2max 4.1 this reads "Δul   max 4.10 %" beside index "2", in the place
                ' where cases 1 to 3 show case 1.
                Ergebnis1_2.Text = "Δul   max " & Format(du2max, "0.00") & " %"
                Ergebnis1_2_Index.Text = "2"
                ' Row 2 stays collapsed so the case-2 value is not shown a second time below row
                ' 1.
                Ergebnis2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis3.Visibility = Windows.Visibility.Collapsed
                Ergebnis3_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis3_2_Index.Visibility = Windows.Visibility.Collapsed
            ' Case 5 is identical to case 4 except that row 3 is made visible.
            Case 5
                Ergebnis0.Visibility = Windows.Visibility.Collapsed
                Ergebnis1.Visibility = Windows.Visibility.Visible
                Ergebnis1_Index.Visibility = Windows.Visibility.Visible
                Ergebnis1_2.Visibility = Windows.Visibility.Visible
                Ergebnis1_2_Index.Visibility = Windows.Visibility.Visible
                Ergebnis1_Index.Text = "2"
                Ergebnis1_2.Text = "Δul   max " & Format(du2max, "0.00") & " %"
                Ergebnis1_2_Index.Text = "2"
                Ergebnis2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis3.Visibility = Windows.Visibility.Visible
                Ergebnis3_2.Visibility = Windows.Visibility.Visible
                Ergebnis3_2_Index.Visibility = Windows.Visibility.Visible
            ' Case 6 is identical to case 1 except that row 3 is made visible; du2max is unused
            ' because row 2 is collapsed.
            Case 6
                Ergebnis0.Visibility = Windows.Visibility.Collapsed
                Ergebnis1.Visibility = Windows.Visibility.Visible
                Ergebnis1_Index.Visibility = Windows.Visibility.Visible
                Ergebnis1_2.Visibility = Windows.Visibility.Visible
                Ergebnis1_2_Index.Visibility = Windows.Visibility.Visible
                Ergebnis1_Index.Text = "1"
                Ergebnis1_2.Text = "Δul   max " & Format(du1max, "0.00") & " %"
                Ergebnis1_2_Index.Text = "1"
                Ergebnis2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis3.Visibility = Windows.Visibility.Visible
                Ergebnis3_2.Visibility = Windows.Visibility.Visible
                Ergebnis3_2_Index.Visibility = Windows.Visibility.Visible
            ' Neither du1max nor du2max is used. The index texts of rows 1 and 2 are left as they
            ' were, which is harmless because both rows are collapsed.
            Case 7
                Ergebnis0.Visibility = Windows.Visibility.Collapsed
                Ergebnis1.Visibility = Windows.Visibility.Collapsed
                Ergebnis1_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis1_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis1_2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2.Visibility = Windows.Visibility.Collapsed
                Ergebnis2_2_Index.Visibility = Windows.Visibility.Collapsed
                Ergebnis3.Visibility = Windows.Visibility.Visible
                Ergebnis3_2.Visibility = Windows.Visibility.Visible
                Ergebnis3_2_Index.Visibility = Windows.Visibility.Visible
        End Select

        ' Kept in fields so pbRand_Click can pass them on after Init has returned.
        Randbedingungen(1) = rb1
        ' The six flags are stored in the parameter order rb1 to rb6, which is the order
        ' pbRand_Click later passes them on in.
        Randbedingungen(2) = rb2
        Randbedingungen(3) = rb3
        Randbedingungen(4) = rb4
        Randbedingungen(5) = rb5
        Randbedingungen(6) = rb6

        ' The button appears when at least one condition is true; with all six false it stays
        ' hidden.
        If Randbedingungen(1) Or Randbedingungen(2) Or Randbedingungen(3) Or Randbedingungen(4) Or _
           Randbedingungen(5) Or Randbedingungen(6) Then
            ' For example, if only rb4 is true the Or chain is true and the button shows. The Or
            ' operator evaluates all six operands, which is harmless since they are plain stored
            ' values.
            pbRand.Visibility = Windows.Visibility.Visible
        Else
            ' When the button is collapsed, pbOk is the only way out of this dialog, and
            ' pbRand_Click cannot run.
            pbRand.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' DialogResult is never set, so a caller's ShowDialog on this window returns False after
    ''' Close.
    ''' </summary>
    Private Sub pbOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles pbOk.Click
        ' Close ends the modal loop of ShowDialog and returns control to whoever opened this
        ' dialog.
        Me.Close()
    End Sub

    ''' <summary>
    ''' The conditions dialog replaces this one on screen instead of stacking on top of it. It
    ''' receives the same six flags that Init stored.
    ''' </summary>
    Private Sub pbRand_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles pbRand.Click
        ' The new window is created before Close, while this dialog is still open; only its Owner
        ' and Init need to be set before it is shown.
        Dim window1 As New RandbedingungDialog

        ' This dialog closes before the conditions dialog opens, so only one of them is on screen.
        ' The fields are still readable after Close.
        Me.Close()

        ' The owner is the main window because this dialog is already closed and a closed window
        ' cannot own another.
        window1.Owner = MainWindow.GetInstance
        ' Indices 1 to 6 are passed in order, so rb1 given to this dialog's Init arrives as the
        ' first argument there. Init is called before ShowDialog, which blocks.
        window1.Init(Randbedingungen(1), Randbedingungen(2), Randbedingungen(3), Randbedingungen(4), Randbedingungen(5), Randbedingungen(6))
        ' Blocks until the conditions dialog is closed; the result dialog is not shown again
        ' afterwards.
        window1.ShowDialog()
    End Sub
#End Region

End Class
