' Shows a WPF registration window: it checks its command line when built, shows the current
' licence state when loaded, and registers either from a typed licensee and key or from a licence
' file. Each lookup or decryption is tried first with the commercial product code and, if that
' fails, with the residential one. The code that worked is then used for the product check and the
' registry write. The licence is kept in a shared field. After a registration passes its checks,
' the inputs are locked, and RegistrierungOk tells whether the registry write worked.
Imports System.Diagnostics
Imports System.Windows
Imports Microsoft.Win32
Imports TEAM_RegCore
Imports SyviNor

''' <summary>
''' Interaktionslogik für MainWindow.xaml
''' </summary>
Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' The commercial code must be tried first: every retry switches only from this code to
    ''' ProduktCodeWohnung, never back.
    ''' </summary>
    Public Const ProduktCodeGewerbe As String = "IP5G"
    Public Const ProduktCodeWohnung As String = "IP5W"
    ''' <summary>
    ''' Set by the Loaded handler or by either registration handler, and then read by the same
    ''' handler for the licensee, user data and registry write.
    ''' </summary>
    Dim licence As Licence
    ''' <summary>
    ''' Demo-day count taken from the third command-line element; it is passed to checkLicenceState
    ''' and decides the status text for an expired demo.
    ''' </summary>
    Private intDemoDays As Integer

    'Setzt nach Registrierung auf true
    Private _RegistrierungOk As Boolean = False
    ' Standardmäßig ist _regRequired = True, geht man "normal" durch das Programm wird _regRequired als Argument weitergereicht und ist false.
    Private _regRequired As Boolean = True
    ''' <summary>
    ''' True only after writeLicenceToReg has returned True in this window's lifetime, so callers
    ''' can tell a written registration from one that merely passed the checks.
    ''' </summary>
    Public ReadOnly Property RegistrierungOk() As Boolean
        Get
            Return _RegistrierungOk
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ' Element 0 is the program path, so six elements means five arguments; only indexes 1, 2
        ' and 4 are read here.
        Dim parameter() As String = System.Environment.GetCommandLineArgs()
        Dim success As Boolean = True
        Try
            ' A wrong count only clears the flag; the indexing below then either throws, which is
            ' caught, or goes on, but the flag stays False either way.
            If parameter.Length <> 6 Then
                success = False
            End If
            If parameter(1) <> ProduktCodeGewerbe Then
                success = False
            End If
            ' A non-numeric value makes CInt throw, and so does a value CBool cannot convert
            ' below; both reach the Catch and end in the exit.
            intDemoDays = CInt(parameter(2))
            _regRequired = CBool(parameter(4))
        Catch ex As System.Exception
            success = False
        End Try
        If Not success Then
            MessageBox.Show("Das Programm wurde nicht korrekt gestartet.", "epINSTROM - Software-Registrierung", MessageBoxButton.OK, MessageBoxImage.Error)
            ' The process ends inside the constructor, so with bad arguments the window never
            ' shows and the exit code is -1.
            System.Environment.Exit(-1)
        End If
    End Sub

    Private Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Loaded
        Me.Title = "epINSTROM - Software-Registrierung"
        '--- anzuzeigende Versionsnummer holen
        Dim myVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Me.tbVersion.Text = "Version " + myVersion.ToString(3)

        '--- Infotext
        Me.TextBlockInfo.Text = "Um das Programm zu registrieren, tragen Sie bitte in die Felder «Registriert für» und «Schlüssel» die Daten ein, die Ihnen mitgeteilt wurden." +
            "Sie können auch die Registrierungsdatei laden, die Ihnen zugesendet wurde. Hierzu verwenden Sie bitte den Knopf «Laden»." + vbCrLf + vbCrLf +
            "Nach erfolgreicher Registrierung der Software werden in das rechte Feld «Benutzerinformationen» automatisch Ihre Daten eingetragen."

        '--- Registrierung nur möglich, wenn Schreibrechte auf Registry vorhanden
        If LicenceManager.isRegistryWritePermission = False Then
            ButtonLaden.IsEnabled = False
            ButtonRegister.IsEnabled = False
        End If

        ' The licence is checked only when the caller passed False; with True the window just asks
        ' for registration.
        If _regRequired Then
            statusLabel.Text = "Registrierung erforderlich"

        Else
            Dim strProduktCode As String = ProduktCodeGewerbe
            Dim enumRegState As LicenceManager.enumRegState
            Try
                enumRegState = LicenceManager.checkLicenceState("teamVN_1", strProduktCode, intDemoDays, "", 0, Nothing)
                ' Example: a valid residential licence gives a non-valid state for IP5G, so the
                ' check is repeated with IP5W, and strProduktCode stays IP5W for
                ' readLicenceFromReg below.
                If enumRegState <> LicenceManager.enumRegState.stateRegValide Then
                    strProduktCode = ProduktCodeWohnung
                    enumRegState = LicenceManager.checkLicenceState("teamVN_1", strProduktCode, intDemoDays, "", 0, Nothing)

                End If
            Catch ex As Exception
                ' Any exception from either check is shown as an invalid registration rather than
                ' passed up to the caller.
                enumRegState = LicenceManager.enumRegState.stateError
            End Try

            Select Case enumRegState
                Case LicenceManager.enumRegState.stateNotRegYet
                    statusLabel.Text = "Nicht registriert"
                    ' notwendig um die Übergabepraameterprüfung sauber zu bestehen.
                    LicenceManager.startDemoMode(ProduktCodeGewerbe)
                    ' nichts ändern
                Case LicenceManager.enumRegState.stateDemoValide
                    statusLabel.Text = "Gültiger Demomodus"
                    ' nichts ändern
                Case LicenceManager.enumRegState.stateRegValide
                    statusLabel.Text = "Gültige Registrierung"
                    Try
                        ' The licensee is read under the code that was valid; if that read fails,
                        ' the status stays without the name.
                        licence = LicenceManager.readLicenceFromReg(strProduktCode)
                        statusLabel.Text += ": " & licence.getLicensee()
                    Catch ex As Exception
                        ' nichts tun
                    End Try
                Case LicenceManager.enumRegState.stateDemoExpired
                    ' Example: started with 0 demo days, an expired demo is shown as not
                    ' registered rather than as an invalid demo mode.
                    If intDemoDays > 0 Then
                        statusLabel.Text = "Ungültiger Demomodus"
                    Else
                        statusLabel.Text = "Nicht registriert"
                    End If
                Case LicenceManager.enumRegState.stateError
                    statusLabel.Text = "Ungültige Registrierung"
            End Select
        End If
    End Sub

    Private Sub cancelBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub registerButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRegister.Click
        Dim benutzerdaten As UserData
        Dim s_code As String
        Dim s_KEY As String = ProduktCodeGewerbe ' <-- Wird nach fehlgeschlagenem Versuch auf ProduktCodeWohnung umgestellt, dazu muss mit ProduktCodeGewerbe begonnen werden.
        Dim s_msg As String = ""
        Dim mitteilung As String = ""
        ' The raw text must have at least 3 characters; the length is checked again after the
        ' whitespace cleanup below.
        If TextboxSchluessel.Text.Length < 3 Then
            RegClientTools.Hinweis("Der Eintrag unter 'Registriert für' ist falsch!" + vbCrLf + "Es ist kein Schlüssel eingetragen!", "", MessageBoxButton.OK)
            Exit Sub
        End If

        Try
            s_code = TextboxSchluessel.Text
            ' CRLF is replaced before lone LF, so a Windows line break turns into one space and
            ' leaves no stray CR.
            s_code = s_code.Replace(vbCrLf, " ")
            s_code = s_code.Replace(vbLf, " ")
            ' Repeated until no double space is left. Example: "AB\r\n  CD " becomes "AB   CD ",
            ' then "AB  CD ", then "AB CD ", and Trim gives "AB CD".
            While s_code.IndexOf("  ") >= 0
                s_code = s_code.Replace("  ", " ")
            End While
            s_code = s_code.Trim
            ' Whitespace-only input passes the length check above but is empty here.
            If s_code.Length < 1 Then
                RegClientTools.Hinweis("Registrierung fehlgeschlagen!" + vbCrLf + "Es ist kein Schlüssel eingetragen!", "", MessageBoxButton.OK)
                Exit Sub
            End If

            ' Either an exception or a Nothing result with the commercial code triggers one retry
            ' with the residential code. An exception or a Nothing result from the retry goes to
            ' the outer Catch.
            Try
                licence = LicenceManager.getLicenceFromEncryptedData(s_code, Me.TextBoxlicenceString.Text, s_KEY)
                ' Aus irgendeinem Grund kann drauf bestanden werden, dass SonarQube die Exception auch als Variable kennt.
                If licence Is Nothing Then Throw New Exception("Missbrauch von Exception-Handling!")

            Catch ex As Exception
                s_KEY = ProduktCodeWohnung
                licence = LicenceManager.getLicenceFromEncryptedData(s_code, Me.TextBoxlicenceString.Text, s_KEY)
                If licence Is Nothing Then Throw New Exception("Missbrauch von Exception-Handling!")
            End Try

        Catch ex As Exception
            ' The error number shown is whatever LicenceManager.iERROR holds after the failed
            ' attempt.
            RegClientTools.Hinweis("Der Eintrag unter 'Registriert für' ist falsch!" & vbCrLf & "E = " & LicenceManager.iERROR.ToString, "", MessageBoxButton.OK)
            Exit Sub
        End Try

        mitteilung = ""
        ' The hardware key in the decrypted user data must equal this fixed string exactly;
        ' otherwise error 9000 is reported and nothing is stored.
        Dim success As Boolean = ("BBBEA002-1A1F-49CB-AA1F-7A5634C184EA-EF4" = licence.getUserData.getUserHardwareKey)
        If Not success Then
            RegClientTools.Hinweis("Der Eintrag unter 'Registriert für' ist falsch!" & vbCrLf & "E = 9000" & vbCrLf & mitteilung, "", MessageBoxButton.OK)
            Exit Sub
        End If
        ' The product description must equal the code that decrypted the key, so a licence for the
        ' other product line is rejected with 9001 and both codes shown.
        success = (licence.getProductDescription = s_KEY)
        mitteilung = "[" + licence.getProductDescription + "] <> [" + s_KEY + "]"
        If Not success Then
            RegClientTools.Hinweis("Der Eintrag unter 'Registriert für' ist falsch!" & vbCrLf & "E = 9001" & vbCrLf & mitteilung, "", MessageBoxButton.OK)
            Exit Sub
        End If
        benutzerdaten = licence.getUserData
        ' One value per line, in a fixed order: name, surname, company, department, address,
        ' location, e-mail, user ID.
        Me.userDataTextBox.Text = benutzerdaten.getUserName & vbCrLf & benutzerdaten.getUserSurname & vbCrLf & benutzerdaten.getCompanyName & vbCrLf & benutzerdaten.getCompanyDepartment & vbCrLf & benutzerdaten.getUserAdress & vbCrLf & benutzerdaten.getUserLocation & vbCrLf & benutzerdaten.getUserEmail & vbCrLf & benutzerdaten.getUserID
        ' After this point the inputs and buttons are locked, so only one registration can happen
        ' per window; Cancel now closes the program.
        Me.ButtonRegister.IsEnabled = False
        Me.TextBoxlicenceString.IsReadOnly = True
        Me.TextBoxlicenceString.Background = System.Windows.Media.Brushes.WhiteSmoke
        Me.TextboxSchluessel.IsReadOnly = True
        Me.TextboxSchluessel.Background = System.Windows.Media.Brushes.WhiteSmoke
        Me.ButtonLaden.IsEnabled = False
        Me.ButtonCancel.Content = "Beenden"
        Me.ButtonCancel.ToolTip = "Programm beenden"

        Me.statusLabel.Text = "Gültige Registrierung: " & Me.licence.getLicensee()
        ' The licence is stored under the same product code that passed the checks;
        ' RegistrierungOk is set only if the write reports success.
        If LicenceManager.writeLicenceToReg(Me.licence, s_KEY) Then
            _RegistrierungOk = True
            RegClientTools.Hinweis("Die Registrierung war erfolgreich." & vbCrLf & vbCrLf & "Sie müssen epINSTROM neu starten, damit die Registrierung korrekt erkannt wird.", "", MessageBoxButton.OK)
        Else
            RegClientTools.Hinweis("Registrierung fehlgeschlagen!" + vbCrLf + "E = 9002", "", MessageBoxButton.OK)
        End If

    End Sub

    Private Sub loadLicenceFileButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLaden.Click
        Dim openFileDialog As OpenFileDialog
        Dim benutzerdaten As UserData
        Dim mitteilung As String = ""
        Dim s_KEY As String = ProduktCodeGewerbe ' <-- Wird nach fehlgeschlagenem Versuch auf ProduktCodeWohnung umgestellt, dazu muss mit ProduktCodeGewerbe begonnen werden.

        Try
            openFileDialog = New OpenFileDialog()
            benutzerdaten = New UserData()
            ' Only .txt files are offered for the licence file.
            openFileDialog.Filter = "(*.txt)|*.txt"
            ' ShowDialog returns a nullable Boolean; cancelling the dialog skips everything below.
            If openFileDialog.ShowDialog(Me) Then
                Try
                    Try
                        ' benutzerdaten is passed to both attempts, and its fields are shown in
                        ' the user data box after the checks succeed.
                        licence = LicenceManager.readLicenceFromFile(openFileDialog.FileName, benutzerdaten, s_KEY)
                        If licence Is Nothing Then Throw New Exception("Missbrauch von Exception-Handling!")
                    Catch ex As Exception
                        s_KEY = ProduktCodeWohnung
                        licence = LicenceManager.readLicenceFromFile(openFileDialog.FileName, benutzerdaten, s_KEY)
                    End Try
                Catch ex As Exception
                    ' A failed retry clears both fields so no part of a rejected file stays
                    ' visible.
                    Me.TextBoxlicenceString.Text = ""
                    userDataTextBox.Text = ""
                    RegClientTools.Hinweis("Registrierung fehlgeschlagen!" + vbCrLf + "E = " & LicenceManager.iERROR.ToString, "", MessageBoxButton.OK)
                    Exit Sub
                End Try

                Try
                    Me.TextBoxlicenceString.Text = licence.getLicensee()
                    ' Shows the encrypted data for now; it is replaced by the plain user data once
                    ' the checks below pass.
                    userDataTextBox.Text = licence.getEncryptedData()
                    ' The key box is cleared because the loaded file supplies the data in its
                    ' place.
                    TextboxSchluessel.Text = ""
                Catch ex As Exception
                    Me.TextBoxlicenceString.Text = ""
                    userDataTextBox.Text = ""
                    RegClientTools.Hinweis("Registrierung fehlgeschlagen!" + vbCrLf + "E = " & LicenceManager.iERROR.ToString, "", MessageBoxButton.OK)
                    Exit Sub

                End Try

                mitteilung = ""
                ' The same fixed hardware-key and product-code checks as for manual entry, but
                ' each failure also clears the filled fields.
                Dim success As Boolean = ("BBBEA002-1A1F-49CB-AA1F-7A5634C184EA-EF4" = licence.getUserData.getUserHardwareKey)
                If Not success Then
                    Me.TextBoxlicenceString.Text = ""
                    userDataTextBox.Text = ""
                    RegClientTools.Hinweis("Registrierung fehlgeschlagen!" + vbCrLf + "E = 9000" + vbCrLf + mitteilung, "", MessageBoxButton.OK)
                    Exit Sub
                End If
                success = (licence.getProductDescription = s_KEY)
                mitteilung = "[" + licence.getProductDescription + "] <> [" + s_KEY + "]"
                If Not success Then
                    Me.TextBoxlicenceString.Text = ""
                    userDataTextBox.Text = ""
                    RegClientTools.Hinweis("Registrierung fehlgeschlagen!" + vbCrLf + "E = 9001" & vbCrLf & mitteilung, "", MessageBoxButton.OK)
                    Exit Sub
                End If

                ' Built from benutzerdaten, the object passed to readLicenceFromFile, not from
                ' licence.getUserData as in manual registration.
                userDataTextBox.Text = benutzerdaten.getUserName + vbCrLf + benutzerdaten.getUserSurname + vbCrLf + benutzerdaten.getCompanyName + vbCrLf + benutzerdaten.getCompanyDepartment + vbCrLf + benutzerdaten.getUserAdress + vbCrLf + benutzerdaten.getUserLocation + vbCrLf + benutzerdaten.getUserEmail + vbCrLf + benutzerdaten.getUserID
                Me.ButtonRegister.IsEnabled = False
                Me.TextBoxlicenceString.IsReadOnly = True
                Me.TextboxSchluessel.IsReadOnly = True
                Me.TextBoxlicenceString.Background = System.Windows.Media.Brushes.WhiteSmoke
                Me.TextboxSchluessel.Background = System.Windows.Media.Brushes.WhiteSmoke
                Me.ButtonLaden.IsEnabled = False
                Me.ButtonCancel.Content = "Beenden"
                Me.ButtonCancel.ToolTip = "Programm beenden"

                statusLabel.Text = "Gültige Registrierung"
                statusLabel.Text += ": " & licence.getLicensee()
                Dim Licencee As String = System.Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(s_KEY))
                ' As with manual entry, RegistrierungOk is set only when the registry write
                ' reports success.
                If LicenceManager.writeLicenceToReg(Me.licence, s_KEY) Then
                    _RegistrierungOk = True
                    RegClientTools.Hinweis("Die Registrierung war erfolgreich." & vbCrLf & vbCrLf & "Sie müssen epINSTROM neu starten, damit die Registrierung korrekt erkannt wird.", "", MessageBoxButton.OK)
                End If
            End If

        Catch ex As Exception
            ' Any exception not handled above, for example from the file dialog, is passed to
            ' AppError.Message.
            AppError.Message(ex, False)
        End Try

    End Sub

    Private Sub linkInstrom_Click(sender As Object, e As RoutedEventArgs) Handles linkInstrom.Click
        ' Opens the fixed web address through Process.Start, so the system's default handler for
        ' the link is used.
        System.Diagnostics.Process.Start("http://www.registrierung.example")

    End Sub


End Class
