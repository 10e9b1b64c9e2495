' Shows a help file in an embedded browser; callers set HelpFileName and HelpFileMenue before the
' window loads, since loading reads both.
Imports System.Windows.Controls
Imports System.Windows
Imports InstromKernel

Public Class dlgSteuerung

  Private _HelpFileName As String
  Public Property HelpFileName() As String
    Get
      Return _HelpFileName
    End Get
    Set(value As String)
      _HelpFileName = value
    End Set
  End Property

  Private _HelpFileMenue As String
  Public Property HelpFileMenue() As String
    Get
      Return _HelpFileMenue
    End Get
    Set(value As String)
      _HelpFileMenue = value
    End Set
  End Property

  Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
    Dim HelpFilePfComplete As String = Anwendung.Anwendungspfad
    HelpFilePfComplete = HelpFilePfComplete & "\Hilfe\de"

    Me.Title = HelpFileMenue

    ' With Anwendungspfad C:\App and HelpFileName start.htm this yields C:\App\Hilfe\de\start.htm,
    ' which New Uri accepts only as an absolute path.
    HelpFilePfComplete = HelpFilePfComplete & "\" & HelpFileName
    HelpBrowser.Navigate(New Uri(HelpFilePfComplete))
  End Sub
End Class
