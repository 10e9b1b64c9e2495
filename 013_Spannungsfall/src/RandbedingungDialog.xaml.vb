''' <summary>
''' Shows the user which checks on the overcurrent protective devices and the line lengths have
''' failed. Init turns six flags into one message text, and the OK button closes the window.
''' </summary>
Public Class RandbedingungDialog
    ''' <summary>
    ''' Each flag adds its message in a fixed order, followed by a blank line. Only b6's message has
    ''' no line break after it. Example: if only b2 and b6 are true, the text is the In2 message, a
    ''' blank line, and then the device-current message.
    ''' </summary>
    Public Sub Init(b1 As Boolean, b2 As Boolean, b3 As Boolean, b4 As Boolean, b5 As Boolean, b6 As Boolean)
        Dim s As String = ""
        If b1 Then
            s = "Überstrom-Schutzeinrichtung (In1) ist für den gewählten Leiterquerschnitt (l1) zu groß!" & vbCrLf & vbCrLf
        End If
        If b2 Then
            s = s & "Überstrom-Schutzeinrichtung (In2) ist für den gewählten Leiterquerschnitt (l2) zu groß!" & vbCrLf & vbCrLf
        End If
        If b3 Then
            s = s & "Der Nennstrom der Überstrom-Schutzeinrichtung (In2) ist größer als" & vbCrLf & "der der vorgeschalteten Überstrom-Schutzeinrichtung (In1)!" & vbCrLf & vbCrLf
        End If
        If b4 Then
            s = s & "Die maximale Leitungslänge l1max wird überschritten!" & vbCrLf & vbCrLf
        End If
        If b5 Then
            s = s & "Die maximale Leitungslänge l2max wird überschritten!" & vbCrLf & vbCrLf
        End If
        If b6 Then
            s = s & "Der Nennstrom des Betriebsmittels ist größer als der der vorgeschalteten Überstrom-Schutzeinrichtung!"
        End If
        Me.Bedingung.Text = s
    End Sub

    Private Sub pbOk_Click(sender As Object, e As Windows.RoutedEventArgs) Handles pbOk.Click
        Me.Close()
    End Sub
End Class
