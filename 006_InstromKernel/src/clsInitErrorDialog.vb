' Connects AppError to a WPF error dialog. SetErrorDialog must run first: it registers
' ShowErrorDialog as the dialog callback and sets the log file, retry time and log level. It also
' registers the login user and password strings with AddHideProperty. ShowErrorDialog then passes
' both the message and the details through AppError.HidePassword before showing them.
Imports System.Windows

Imports SyviNor

Public Class clsInitErrorDialog

    Public Shared Sub SetErrorDialog()
        AppError.ErrorDialog = AddressOf ShowErrorDialog
        AppError.LogFileName = Anwendung.LogFileName
        AppError.RetryTime = 0
        AppError.LogStufe = 1
        AppError.AddHideProperty("User ID=" & Anwendung.Benutzer)
        AppError.AddHideProperty("Password=" & Anwendung.Passwort)
    End Sub

    Private Shared Function ShowErrorDialog(ex As Exception, AddText As String, ErrorCount As Integer, ProgrammEnde As Boolean) As Boolean
        Try
            Dim ExceptionType As Type = ex.GetType
            Dim ErrorCountText As String

            ' The count is shown only for repeats, for example " (3)" when ErrorCount is 3, and
            ' nothing for 0 or 1.
            If ErrorCount <= 1 Then ErrorCountText = "" Else ErrorCountText = " (" & ErrorCount & ")"

            Dim Meldung As String = ex.Source & ": " & ExceptionType.FullName & ErrorCountText & vbCrLf & vbCrLf & ex.StackTrace

            If AddText <> "" Then Meldung = Meldung & vbCrLf & vbCrLf & AddText

            Dim Dialog As New dlgMeldung(dlgMeldung.enmMeldungsdialog.Fehler, Anwendung.Resources("Fehler"), SyviNor.AppError.HidePassword(ex.Message), SyviNor.AppError.HidePassword(Meldung), MessageBoxButton.OK)
            
            ' Setting the owner has its own Try so that a missing or unusable main window does not
            ' stop the dialog from appearing.
            Try
                Dialog.Owner = Application.Current.MainWindow
            Catch ex1 As Exception
                ' ignore
            End Try

            Return Dialog.ShowDialog.Value

        Catch ex2 As Exception
            MessageBox.Show(ex2.Message & vbCrLf & vbCrLf & ex2.Source & vbCrLf & ex2.StackTrace)
            Return False
        End Try
    End Function

End Class
