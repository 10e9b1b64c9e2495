' A modal dialog for choosing the rated residual current of a clsFIBase: 10, 30 or 300 mA, stored
' as 0.01, 0.03 or 0.3. Init must be called after construction and before the dialog is shown,
' because it supplies both the localized texts and the object to edit. The current value
' preselects a radio button. OK writes the chosen value back and sets DialogResult to True; Cancel
' leaves the object untouched.
Imports System.Windows
Imports System.Windows.Controls

Public Class FISchalterDialog

    Dim FISchalter As clsFIBase

    Public Sub New()
        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()
    End Sub

    Public Sub Init(ByVal Resourcen As InstromKernel.clsResourcen, ByVal FISchalter As clsFIBase)

        Me.FISchalter = FISchalter
        InitResourcen(Resourcen)
        Initdata()

    End Sub

    Private Sub InitResourcen(ByVal Resourcen As InstromKernel.clsResourcen)
        OkButton.Content = Resourcen.Text("Ok")
        CancelButton.Content = Resourcen.Text("Abbrechen")
        Title = Resourcen.Text("FI-Schalter")
    End Sub
    Private Sub Initdata()
        ' Matching uses exact equality on the Double. A value other than the three listed leaves
        ' every button unchecked, and OK then leaves Strom_IdN as it was.
        Select Case FISchalter.Strom_IdN
            Case 0.01
                FI_10mA.IsChecked = True
            Case 0.03
                FI_30mA.IsChecked = True
            Case 0.3
                FI_300mA.IsChecked = True
        End Select
    End Sub

    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' IsChecked is a nullable Boolean. An unset (Nothing) state counts as false here, so that
        ' button writes nothing.
        If FI_10mA.IsChecked Then
            FISchalter.Strom_IdN = 0.01
        End If
        If FI_30mA.IsChecked Then
            FISchalter.Strom_IdN = 0.03
        End If
        If FI_300mA.IsChecked Then
            FISchalter.Strom_IdN = 0.3
        End If
        DialogResult = True
        Close()
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        DialogResult = False
        Close()
    End Sub

End Class
