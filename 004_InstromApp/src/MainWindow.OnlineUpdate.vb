' Handles the outcome of an online update check started through _updater, where param carries a
' Boolean that is True for an automatic check. A successful check opens a modal update window, and
' that window is given updateReadyToInstall as its callback for confirming installation. A failed
' check shows an error only when the user requested the check.
Imports InstromKernel

Imports System.ComponentModel
Imports System.Windows
Imports SyviNor

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub _updater_UpdateCheckSuccessful(ByVal [updater] As SyviNor.OnlineUpdater, ByVal updateAvailable As Boolean, ByVal param As Object) Handles _updater.UpdateCheckSuccessful
        ' CBool throws if param cannot be converted to Boolean, and a Nothing param counts as a
        ' user-requested check.
        Dim automatischePruefung = CBool(param)

        ' Example: an automatic check with no update gives False OrElse False, so the window is
        ' skipped. A user-requested check opens the window even when no update exists.
        If (updateAvailable OrElse Not automatischePruefung) Then
            'Ein Update ist verfügbar oder es wurde danach gefragt => Updaten-Fenster anzeigen
            Dim updWnd As WPFControls.OnlineUpdaterWnd = New WPFControls.OnlineUpdaterWnd(Me._updater, AddressOf Me.updateReadyToInstall)
            updWnd.Title = Anwendung.ApplicationName & " - " & Anwendung.Translate("Online-Update")
            updWnd.Translator = New SyviNor.clsTools.TranslateDelegate(AddressOf Anwendung.Translate)
            updWnd.ImageLogo =
                New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/syleTra;component/Images/syleTra-Logo-Schrift-Transparent.png"))
            updWnd.Owner = Me
            ' ShowDialog blocks until the update window closes, and setting Owner keeps that
            ' window above this one.
            updWnd.ShowDialog()
        Else
            'Update-Prüfung wirkte automatisch. Kein update verfügbar und nicht danach gefragt: Update-Cache leeren
            If (automatischePruefung) Then
                updater.ClearUpdateCache()
            End If
        End If
    End Sub

    Private Sub _updater_UpdateCheckFailed(ByVal ex As Exception, ByVal param As Object) Handles _updater.UpdateCheckFailed
        If (Not CBool(param)) Then
            'Update-Prüfung by user war nicht erfolgreich: Meldung ausgeben. Bei automatischer Prüfung soll nicht gestört werden
            Anwendung.Fehler(Anwendung.Translate("Die Prüfung auf Software-Updates war nicht erfolgreich."),
                             Anwendung.Translate("Beachten Sie Bitte, dass hierfür eine Internet-Verbindung erforderlich ist.") & vbCrLf _
                                & vbCrLf & "[" & ex.Message & "]", MessageBoxButton.OK, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the user presses OK. Cancel or closing the prompt returns False.
    ''' </summary>
    Public Function updateReadyToInstall() As Boolean
        Dim frage As MessageBoxResult = Anwendung.Rueckfrage(Anwendung.Translate("Zur Installation des Updates wird die Anwendung automatisch beendet."),
                                                             Anwendung.Translate("Nicht gespeicherte Daten gehen dabei verloren!"), MessageBoxButton.OKCancel, Nothing)

        If (frage = MessageBoxResult.OK) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
