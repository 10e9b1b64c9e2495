' Shows an information dialog with the version and license state, then closes itself after
' StartInfoMilliseconds. As the startup window, it waits one 100 ms dispatcher tick after Loaded.
' It then creates MainWindow as Application.Current.MainWindow, fills the license texts, arms the
' close timer and starts data preloading, and closing the dialog shows MainWindow. Opened any
' other way, it fills the texts directly on Loaded. GetInstance holds the latest dialog, and only
' the startup window clears it when closing.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Media.Animation

Public Class dlgInfo

    ''' <summary>
    ''' One-shot timer, started only for the startup window, so MainWindow creation happens after
    ''' the dialog has loaded.
    ''' </summary>
    Private WithEvents _timerInit As New DispatcherTimer
    ''' <summary>
    ''' Fires Close once StartInfoMilliseconds have passed since initControls, in demo and licensed
    ''' mode alike.
    ''' </summary>
    Private WithEvents _timerClose As New DispatcherTimer
    Private _sbClose As Storyboard

    Private _isStartupWindow As Boolean = False

    Public Shared Property GetInstance As Window

    Public Sub New(Optional isStartupWindow As Boolean = True)
        InitializeComponent()

        _isStartupWindow = isStartupWindow

        Me.Title = InstromKernel.Anwendung.Translate("Information")

        Me.Topmost = True

        tbRegStatus.Visibility = Windows.Visibility.Visible
        tbDemoStatus.Visibility = Windows.Visibility.Visible
        ' Placeholder text until initLizenzInfo runs, which is 100 ms after Loaded for the startup
        ' window.
        tbRegStatus.Text = "Bitte warten..."
        tbDemoStatus.Text = ""

        tbInstromLink.Visibility = Windows.Visibility.Visible
        tbRegisterLink.Visibility = Windows.Visibility.Collapsed

        ProgressBarClose.Visibility = Windows.Visibility.Collapsed
        ' Set by every instance, so it points at the most recently constructed dialog.
        GetInstance = Me

    End Sub

    ''' <summary>
    ''' initialisieren bei Start
    ''' </summary>
    Private Sub initControls()

        'Info über Lizenz - VOR Progressbar!!! -> sonst sind die Infos noch nicht belastbar.
        initLizenzInfo()

        ' The progress bar only shows for a running demo, but the close timer below is armed in
        ' every case.
        If InstromKernel.Anwendung.IsValidDemo Then
            ProgressBarClose.Visibility = Windows.Visibility.Visible
            startProgressbar(InstromKernel.Anwendung.StartInfoMilliseconds)
        Else
            ProgressBarClose.Visibility = Windows.Visibility.Collapsed
        End If

        _timerClose.Interval = TimeSpan.FromMilliseconds(InstromKernel.Anwendung.StartInfoMilliseconds)
        _timerClose.Start()

    End Sub

    Private Function initLizenzInfo() As Boolean

        Try

            ' The register link is the default and stays visible in both demo branches, and only
            ' the licensed branch swaps it back for the vendor link.
            tbInstromLink.Visibility = Windows.Visibility.Collapsed
            tbRegisterLink.Visibility = Windows.Visibility.Visible

            If InstromKernel.Anwendung.IsValidDemo Then
                'Gültige Demo
                tbRegStatus.Visibility = Windows.Visibility.Visible
                tbRegStatus.Text = InstromKernel.Anwendung.Translate("Demo-Version")
                tbDemoStatus.Text = InstromKernel.Anwendung.Translate("Verbleibende Zeit") & ": " & InstromKernel.Anwendung.RestDemotage.ToString & " " & InstromKernel.Anwendung.Translate("Tage")
                tbDemoStatus.Visibility = Windows.Visibility.Visible
            ElseIf InstromKernel.Anwendung.IsInvalidDemo Then
                'Demo abgelaufen

                tbRegStatus.Visibility = Windows.Visibility.Visible
                tbRegStatus.Text = InstromKernel.Anwendung.Translate("Demo-Version")
                tbDemoStatus.Text = InstromKernel.Anwendung.Translate("Verbleibende Zeit") & ": " & InstromKernel.Anwendung.Translate("abgelaufen")
                tbDemoStatus.Visibility = Windows.Visibility.Visible

            Else
                'Registrierung
                tbRegStatus.Visibility = Windows.Visibility.Visible
                tbRegStatus.Text = InstromKernel.Anwendung.Translate("Lizenziert für") & ": " & InstromKernel.Anwendung.RegisteredUser
                ' Hidden rather than Collapsed keeps the demo line's space in the layout.
                tbDemoStatus.Visibility = Windows.Visibility.Hidden

                tbInstromLink.Visibility = Windows.Visibility.Visible
                tbRegisterLink.Visibility = Windows.Visibility.Collapsed

            End If

        Catch ex As Exception
            ' Visibility changes made before the exception stay in effect.
            SyviNor.AppError.Message(ex, False)
            Return False
        End Try

    End Function

    Private Sub startProgressbar(ByVal Milliseconds As Integer)

        'nur starten, wenn keine Animation läuft
        If _sbClose Is Nothing OrElse (_sbClose.GetCurrentState <> ClockState.Active) Then
            ' Bar units are hundredths of a second, so 3000 ms gives a range of 0 to 300 filled
            ' over 3 seconds.
            ProgressBarClose.Minimum = 0
            ProgressBarClose.Maximum = Milliseconds / 10

            Dim da As DoubleAnimation = New DoubleAnimation
            da.From = 0
            da.To = Milliseconds / 10
            ' The duration is whole seconds via CInt, which rounds halves to even, so 2500 ms
            ' gives 2 seconds while Maximum is 250.
            Dim _ts As TimeSpan = New TimeSpan(0, 0, CInt(Milliseconds / 1000))
            da.Duration = New Duration(_ts)
            Storyboard.SetTarget(da, ProgressBarClose)
            Storyboard.SetTargetProperty(da, New PropertyPath("Value"))

            _sbClose = New Storyboard()
            _sbClose.Children.Add(da)

            _sbClose.Begin()
        End If

    End Sub

    ''' <summary>
    ''' Version anzeigen
    ''' </summary>
    Private Sub StartWindow_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        tbVersion.Text = InstromKernel.Anwendung.ApplicationVersion

        If _isStartupWindow Then
            _timerInit.Interval = TimeSpan.FromMilliseconds(100)
            _timerInit.Start()
        Else
            initControls()
        End If
    End Sub

    Private Sub _timerInit_Tick(sender As Object, e As EventArgs) Handles _timerInit.Tick
        ' Stopped first so the tick acts only once.
        _timerInit.Stop()

        'MainWindow öffnen
        Dim m As MainWindow = New MainWindow()
        Application.Current.MainWindow = m

        'jetzt erst initialisieren (sonst ist MainWIndow noch nicht gesetzt/initialisiert)
        initControls()

        ' Runs after initControls, so the close countdown has already started while data preloads.
        m.DatenVorladen()
    End Sub

    '''Auto-Close
    Private Sub _timerClose_Tick(sender As Object, e As EventArgs) Handles _timerClose.Tick
        Me.Close()
    End Sub

    Private Sub StartWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Prevents a pending tick from calling Close again after a manual close.
        _timerClose.Stop()
        If _isStartupWindow Then

            'globale Variable
            GetInstance = Nothing

            ' MainWindow was created hidden in _timerInit_Tick; closing the startup dialog, by
            ' timer or by hand, is what shows it. Closed before that, there is no MainWindow yet.
            If Application.Current.MainWindow IsNot Me Then Application.Current.MainWindow.Show()
        End If
    End Sub

    Private Sub linkInstrom_Click(sender As Object, e As Windows.RoutedEventArgs) Handles linkInstrom.Click
        Process.Start("http://www.software-vendor.example")
    End Sub

    Private Sub linkRegistrierung_Click(sender As Object, e As Windows.RoutedEventArgs) Handles linkRegistrierung.Click
        InstromKernel.Anwendung.StartRegistrierung(False)
    End Sub
End Class
