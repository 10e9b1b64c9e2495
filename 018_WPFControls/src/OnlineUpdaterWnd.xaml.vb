' Shows the local and online application versions, lets the user start an update and displays its
' download progress. The second constructor stores the updater and the confirmation delegate and
' creates a half-second timer. Loaded sets the labels and the first message and then calls
' updateControls. The update button asks the delegate, starts the asynchronous install and sets
' _isInstalling. The updater's events update the progress bar, set _lastDownloadState (read on
' each timer tick) and reset _isInstalling on cancel or failure, and updateControls keeps the
' buttons and the timer in line with that flag.
Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' Interaction logic for OnlineUpdaterWnd.xaml
''' </summary>
Public Class OnlineUpdaterWnd
    ''' <summary>
    ''' Called before every install; only a True result lets the update start.
    ''' </summary>
    Public Delegate Function ReadyToInstallDelegate() As Boolean

    ''' <summary>
    ''' Backs ImageLogo; registered on this window type with a default of Nothing.
    ''' </summary>
    Public Shared ReadOnly ImageLogoProperty As DependencyProperty _
        = DependencyProperty.Register("ImageLogo", GetType(ImageSource), GetType(OnlineUpdaterWnd), New FrameworkPropertyMetadata(Nothing))
    Private WithEvents _updater As SyviNor.OnlineUpdater
    Private _isInstalling As Boolean = False
    ''' <summary>
    ''' Stays Nothing until the first progress event, so timer ticks before then change nothing.
    ''' </summary>
    Private _lastDownloadState As SyviNor.FileDownloader.DownloadState
    ''' <summary>
    ''' Only the second constructor creates this timer. updateControls turns it on while installing
    ''' and off otherwise.
    ''' </summary>
    Private WithEvents _timerUIUpdate As System.Windows.Threading.DispatcherTimer
    Private _ReadyToInstall As ReadyToInstallDelegate
    Public Property Translator As SyviNor.clsTools.TranslateDelegate

    Public Property ImageLogo As ImageSource
        Get
            Return DirectCast(GetValue(ImageLogoProperty), ImageSource)
        End Get
        Set(value As ImageSource)
            SetValue(ImageLogoProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Leaves the updater, the delegate and the timer unset, so Loaded and updateControls skip all
    ''' their work.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Translator = AddressOf SyviNor.clsTools.TranslateNoOp
    End Sub
    ''' <summary>
    ''' A missing delegate throws at once, but the updater is not checked here.
    ''' </summary>
    Public Sub New(ByVal updater As SyviNor.OnlineUpdater, readyToInstall As ReadyToInstallDelegate)
        InitializeComponent()
        If readyToInstall Is Nothing Then
            Throw New Exception("Fehlerhafter Zustand: Kein Handler für Rückfrage.")
        End If
        _updater = updater
        _ReadyToInstall = readyToInstall
        _timerUIUpdate = New System.Windows.Threading.DispatcherTimer
        _timerUIUpdate.Interval = TimeSpan.FromSeconds(0.5)
        Translator = AddressOf SyviNor.clsTools.TranslateNoOp
    End Sub
    ''' <summary>
    ''' Does nothing without an updater. Both operands of "And" are evaluated.
    ''' </summary>
    Private Sub updateControls()
        If Not _updater Is Nothing Then
            Me.tbVerAktuell.Text = _updater.UpdateInfoLocal.AppVersion
            ' Update is enabled only when an update exists and none is running.
            Me.ExecuteButton.IsEnabled = _updater.IsUpdateAvailable And (Not _isInstalling)

            If Not _updater.HasOnlineInfo Then
                Me.tbVerOnline.Text = "???"
            Else
                Me.tbVerOnline.Text = _updater.UpdateInfoOnline.AppVersion
            End If

            ' Speed and size texts are cleared once no install runs, so stale figures don't
            ' remain.
            If Not _isInstalling Then
                Me.tbSpeed.Text = ""
                Me.tbDone.Text = ""
                Me.CancelButton.Content = Translator("Zurück")
            Else
                Me.CancelButton.Content = Translator("Abbrechen")
            End If

            _timerUIUpdate.IsEnabled = _isInstalling
        End If
    End Sub

    ''' <summary>
    ''' Reads _updater without a null check, so callers need an updater. On every call, a downloaded
    ''' update zip shows the panel with its path for manual unpacking, and otherwise the panel is
    ''' hidden.
    ''' </summary>
    Private Sub SetMeldung(ByVal txt As String, Optional ByVal isError As Boolean = False)
        tbMeldung.Text = txt
        If isError Then
            Me.tbMeldung.Foreground = System.Windows.Media.Brushes.Red
        Else
            Me.tbMeldung.Foreground = System.Windows.Media.Brushes.Black
        End If
        If _updater.IsUpdateZipDownloaded Then
            Me.panelUnzipFailure.Visibility = Windows.Visibility.Visible
            Me.tbUnzipFailure.Text = "Bitte entpacken Sie die folgende Datei manuell und starten Sie die darin enthaltene Setup.exe zur Installation des Updates."
            Me.tbZipLink.Text = _updater.DownloadPathZip
        Else
            Me.panelUnzipFailure.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub


#Region " EVENT HANDLERS "

    Private Sub OnlineUpdaterWnd_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If Not _updater Is Nothing Then
            Me.lblVerAktuell.Text = Translator("Aktuelle Version") & ":"
            Me.lblVerOnline.Text = Translator("Online verfügbar") & ":"
            Me.ExecuteButton.Content = Translator("Update")
            If Not _updater.HasOnlineInfo Then
                SetMeldung(Translator("Fehler beim Suchen nach einem Update."), True)
            ElseIf _updater.IsUpdateAvailable Then
                SetMeldung(Translator("Eine neuere Version ist verfügbar."), False)
            Else
                SetMeldung(Translator("Ihre Version ist auf dem neusten Stand."))
            End If

            updateControls()
        End If
    End Sub

    ''' <summary>
    ''' While installing, this only requests cancellation and the window stays open; the
    ''' UpdateCancelled handler later resets the state.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Not _isInstalling Then
            DialogResult = False
            Close()
        Else
            _updater.CancelInstallAsync()
        End If
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If _ReadyToInstall() Then
            ' The flag is set after the call, so updateControls switches the cancel button to its
            ' abort caption and starts the timer.
            _updater.InstallUpdateAsync(Nothing)
            SetMeldung(Translator("Herunterladen und installieren..."), False)
            _isInstalling = True
            updateControls()
        End If
    End Sub

    Private Sub _updater_UpdateCancelled(ByVal msg As String, ByVal param As Object) Handles _updater.UpdateCancelled
        SetMeldung(msg, False)
        _isInstalling = False
        updateControls()
    End Sub

    Private Sub _updater_UpdateFailed(ByVal ex As System.Exception, ByVal param As Object) Handles _updater.UpdateFailed
        SetMeldung(ex.Message, True)
        _isInstalling = False
        updateControls()
    End Sub

    ''' <summary>
    ''' The bar moves on every event, but the state is only stored. The text is redrawn by the timer
    ''' at most every half second.
    ''' </summary>
    Private Sub _updater_UpdateDownloadProgress(ByVal percentDone As Integer, ByVal state As SyviNor.FileDownloader.DownloadState, ByVal param As Object) Handles _updater.UpdateDownloadProgress
        Me.DownloadProgress.Value = percentDone
        _lastDownloadState = state
    End Sub

    Private Sub _timerUIUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _timerUIUpdate.Tick
        If Not _lastDownloadState Is Nothing Then
            ' 100L keeps the product from overflowing Integer. "/" gives a Double that CInt
            ' rounds: 1 of 3 bytes gives 33. An unknown size (-1) or 0 gives 0 %.
            Dim percent As Integer = If(_lastDownloadState.SizeTotal > 0, CInt((100L * _lastDownloadState.SizeDone) / _lastDownloadState.SizeTotal), 0)
            Me.tbSpeed.Text = SyviNor.clsTools.FormatEinheit(_lastDownloadState.Speed, "B/s", "", " ", "m", 3, 1.0E-20, 1)
            Me.tbDone.Text = SyviNor.clsTools.FormatEinheit(_lastDownloadState.SizeDone, "B", "", " ", "m", 3, 1.0E-20, 1) & " von " & SyviNor.clsTools.FormatEinheit(_lastDownloadState.SizeTotal, "B", "", " ", "m", 3, 1.0E-20, 1) & " (" & percent.ToString() & " %)"
        End If
    End Sub

    ''' <summary>
    ''' Starts UpdateCachePath through the shell, then ends the whole process with exit code 0
    ''' without closing the window normally.
    ''' </summary>
    Private Sub tbZipLink_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles tbZipLink.MouseUp
        System.Diagnostics.Process.Start(_updater.UpdateCachePath)
        System.Environment.Exit(0)
    End Sub
#End Region
End Class
