' Shows an about box filled on load with a translated title, the application version and
' registration data from Anwendung, and closes itself when clicked or when it loses focus.
Imports System.Windows
Imports System.Windows.Controls
Imports InstromKernel


Public Class AboutWindow

  Private Sub AboutWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Me.Title = Anwendung.Translate("Information")
    tbVersion.Text = Anwendung.ApplicationVersion
    txtRegDaten.Text = Anwendung.Registrierungsdaten
  End Sub

  Private Sub Window_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs)
    ' Only a visible window is closed, so later dismissal events do nothing.
    If Me.IsVisible Then
      Me.Close()
    End If
  End Sub

  Private Sub AboutWindow_LostFocus(sender As Object, e As RoutedEventArgs) Handles Me.LostFocus
    If Me.IsVisible Then
      Me.Close()
    End If
  End Sub

  Private Sub linkInstrom_Click(sender As Object, e As RoutedEventArgs) Handles linkInstrom.Click
    Process.Start("http://www.software.example")
  End Sub
End Class
