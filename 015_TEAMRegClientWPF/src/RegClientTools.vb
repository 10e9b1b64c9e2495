Imports System.Windows

Public Class RegClientTools

    ''' <summary>
    ''' Message box under the title of the client's window; a description follows the message after
    ''' a blank line.
    ''' </summary>
    Public Shared Function Hinweis(ByVal Meldung As String, ByVal Beschreibung As String, ByVal Buttons As MessageBoxButton) As MessageBoxResult
        If Beschreibung <> "" Then Meldung = Meldung & vbCrLf & vbCrLf & Beschreibung
        Return MessageBox.Show(Meldung, Application.Current.MainWindow.Title, Buttons)
    End Function

End Class
