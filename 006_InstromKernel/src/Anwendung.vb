' Central static hub of the application: it derives every working path from one base folder,
' prepares that folder tree at startup, reads and writes the program INI, shows the standard
' message dialogs and evaluates the licence. The base folder is the user's documents folder, or a
' folder given as the first command-line argument. Init is the entry point and fixes the order:
' CheckDatenPath runs ReadStartParameter before any path is built, creates and fills the folders,
' then Resources is created for Translate, a deferred start hint is shown and ReadSettings fills
' the shared Programm structure. Every member is Shared, so Programm, Resources, the licence and
' the product code exist once per process. CheckRegistrierung sets the product code that
' IstBasisversion, KannGewerbebau and RegistrierteVersion read.
Imports System.IO
Imports System.Windows.Media
Imports SyviNor
Imports TEAM_RegCore

Public Class Anwendung
    Public Const InternetAdresse As String = "http://www.produktseite.example"
    Public Const InternetAdresseHandbuch As String = "http://www.fachverlag.example/handbuch/"
    Public Const SignifikanteStellen As Integer = 3
    Public Const IsEntwicklungsmodus As Boolean = False
    Public Const Sprache As String = "de"
    ''' <summary>
    ''' Country code per catalogue database; the values use both one- and two-letter forms and are
    ''' kept separately per database.
    ''' </summary>
    Public Const Land_SchutzDB As String = "D"
    Public Const Land_KabelDB As String = "D"
    Public Const Land_VerbraucherDB As String = "DE"
    Public Const Land_MotorschutzDB As String = "DE"
    Public Const Land_TrafoDB As String = "DE"


    Public Const SignStellen As Integer = 5
    ''' <summary>
    ''' The False argument to Obsolete makes each use compile with a warning only, so these members
    ''' stay usable.
    ''' </summary>
    <Obsolete("AB, 2011-12-01: Sollte in XAML-Dictionary verschoben werden.", False)>
    Public Const cintStandardButtonHeight As Integer = 56
    <Obsolete("AB, 2011-12-01: Sollte in XAML-Dictionary verschoben werden.", False)>
    Public Const cintStandardButtonWidth As Integer = 90
    <Obsolete("AB, 2011-12-01: Sollte in XAML-Dictionary verschoben werden.", False)>
    Public Const cintStandardButtonLargeWidth As Integer = 130

    <Obsolete("AB, 2011-12-01: Sollte in XAML-Dictionary verschoben werden.", False)>
    Public Shared colL1 As Color = Colors.SaddleBrown
    <Obsolete("AB, 2011-12-01: Sollte in XAML-Dictionary verschoben werden.", False)>
    Public Shared colL2 As Color = Colors.Black
    <Obsolete("AB, 2011-12-01: Sollte in XAML-Dictionary verschoben werden.", False)>
    Public Shared colL3 As Color = Color.FromRgb(112, 112, 150)
    <Obsolete("AB, 2011-12-01: Sollte in XAML-Dictionary verschoben werden.", False)>
    Public Shared colLeitungGruen As Color = Color.FromRgb(69, 204, 2)
    <Obsolete("AB, 2011-12-01: Sollte in XAML-Dictionary verschoben werden.", False)>
    Public Shared colForeColorLabel_KleinerGroesser As Color = Colors.Chocolate

#Region "Fehler"
    ''' <summary>
    ''' Module number handed to the clsResourcen constructor in Init.
    ''' </summary>
    Private Shared Modul_epINSTROM As Integer = 5
#End Region

#Region "Dateinamen"
    ''' <summary>
    ''' Declared without As, so these fields are typed Object; IniDatei, StartIniDatei, LogFileName
    ''' and ReleaseDatei wrap them in CStr before Path.Combine.
    ''' </summary>
    Private Shared cLogFileName = "epINSTROM.log"
    Private Shared cSettingsFileName = "epINSTROM.ini"
    Private Shared cStartFileName = "Start.ini"
    Private Shared cReleaseDatei = "Release.txt"
#End Region

#Region "Datenbank"
    Public Shared ReadOnly DatenbankProgrammKennung As String = "epINSTROM"
    Public Shared ReadOnly DatenbankProgrammKennung_alt As String() = New String() {"IP3", "IP4", "InstromPro"}
    Public Shared ReadOnly DatenbankVersion = "5.2.0"
    Public Shared Sicherungstypen As String = ""

    ''' <summary>
    ''' Returned unchanged by the Benutzer and Passwort properties.
    ''' </summary>
    Private Shared ReadOnly cDatenbankBenutzer As String = "<DB_USER>"
    Private Shared ReadOnly cDatenbankGruppendatei As String = "InstromPro.mdw"
    Private Shared ReadOnly cLeereDatenbank As String = "InstromPro.mdb"
    Private Shared ReadOnly cDatenbankPasswort As String = "<DB_PASSWORD>"

    ''' <summary>
    ''' Bare file names; each matching property joins one with Datenbankpfad, e.g. "ETKabel.mdb"
    ''' with base C:\Docs becomes C:\Docs\epINSTROM\Datenbank\ETKabel.mdb.
    ''' </summary>
    Private Shared cKabelDatenbank As String = "ETKabel.mdb"
    Private Shared cAdresseDatenbank As String = "Adresse.mdb"
    Private Shared cSchutzmodulDatenbank As String = "Schutzmodul.mdb"
    Private Shared cQuerschnittDatenbank As String = "Querschnitt.mdb"
    Private Shared cVerbraucherDatenbank As String = "Verbraucher.mdb"
    Private Shared cSelektivitaetDatenbank As String = "Selektivitaet.mdb"
    Private Shared cTrafoDatenbank As String = "ETTrafo.mdb"
    Private Shared cMotorschutzDatenbank As String = "ETMotorschutz.mdb"
    Private Shared cResourcenDatenbank As String = "Resourcen.mdb"

    ''' <summary>
    ''' Stored without the dot: DeleteAllTempFiles and ProjektTempFileName add it themselves, while
    ''' Path.ChangeExtension accepts the bare form.
    ''' </summary>
    Public Shared ReadOnly Extension_TempFile As String = "tmp"
    Public Shared ReadOnly Extension_BackupFile As String = "bak"
#End Region

#Region "Pfade"
    ''' <summary>
    ''' Each segment starts with a backslash because the path properties append them with &amp;
    ''' rather than Path.Combine, e.g. base C:\Docs gives Arbeitspfad C:\Docs\epINSTROM and Temppfad
    ''' C:\Docs\epINSTROM\Temp.
    ''' </summary>
    Private Shared cArbeitspfad As String = "\epINSTROM"
    Private Shared cDatenbankpfad As String = "\Datenbank"
    Private Shared cVorgabeProjektPfad As String = "\Daten"
    Private Shared cDokumentenpfad As String = "\Dokumente"
    Public Shared cInterface As String = "\Interface"
    Private Shared cTemppfad As String = "\Temp"
    Private Shared cExportpfad As String = "\Export"
    Private Shared cBildpfad As String = "\Bilder"
    Private Shared cUpdateCache As String = "\UpdateCache"
#End Region

#Region "Variablen"

    ''' <summary>
    ''' Nothing until Init gets past CheckDatenPath; while it is Nothing, both Translate overloads
    ''' return the German source text.
    ''' </summary>
    Public Shared Resources As clsResourcen
    ''' <summary>
    ''' Filled by LeseBenutzerdaten and written back by WriteBenutzerdaten.
    ''' </summary>
    Public Shared Benutzerdaten As stcBenutzerdaten

    ''' <summary>
    ''' Removes each *.tmp file in Temppfad; CheckDatenPath creates that folder just before calling
    ''' this. A file that cannot be deleted, e.g. because it is still open, is skipped so the rest
    ''' are still removed. A failure to list the folder itself is reported through AppError.Message
    ''' and not thrown.
    ''' </summary>
    Public Shared Sub DeleteAllTempFiles()
        Try
            For Each dateiname In Directory.GetFiles(Temppfad, "*." + Extension_TempFile)
                Try
                    File.Delete(dateiname)
                Catch ex As Exception
                    ' Datei kann nicht geloescht werden
                End Try
            Next
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fallback owner for the message dialogs when the caller passes no Owner; stays Nothing until
    ''' something assigns it.
    ''' </summary>
    Private Shared _Hauptfenster As System.Windows.Window

    Public Shared Property Hauptfenster() As System.Windows.Window
        Get
            Return _Hauptfenster
        End Get
        Set(ByVal value As System.Windows.Window)
            _Hauptfenster = value
        End Set
    End Property
    ''' <summary>
    ''' Returns True when the database version is older than the program version. Both strings are
    ''' split at dots and compared field by field: major, then minor, then release. Example: DB
    ''' "5.1.9" against program "5.2.0" has equal majors and 1 &lt; 2, so True; "5.2.0" against
    ''' "5.2.0" falls through to 0 &lt; 0, so False. Parts after the third are ignored.
    ''' </summary>
    Public Shared Function VersionsVergleich(ByVal DBVersion As String, ByVal ProgVersion As String) As Boolean

        ' Uebepruefung auf erforderliches Update
        'ProgrammVersion muss groesser oder gleich DBVersion sein
        ' Rückgabe True - update erforderlich
        Try
            ' Fewer than three parts, a non-numeric part or a value above 32767 throws here or in
            ' CShort and ends in the Catch.
            Dim sDBSplit() As String = Split(DBVersion, ".")
            Dim dbMajor As Short = CShort(sDBSplit(0))
            Dim dbMinor As Short = CShort(sDBSplit(1))
            Dim dbRelease As Short = CShort(sDBSplit(2))

            Dim sProgSplit() As String = Split(ProgVersion, ".")
            Dim progMajor As Short = CShort(sProgSplit(0))
            Dim progMinor As Short = CShort(sProgSplit(1))
            Dim progRelease As Short = CShort(sProgSplit(2))

            If dbMajor < progMajor Then
                Return True
            ElseIf dbMajor > progMajor Then
                Return False
            End If

            If dbMinor < progMinor Then
                Return True
            ElseIf dbMinor > progMinor Then
                Return False
            End If

            Return (dbRelease < progRelease)
        Catch ex As Exception
            AppError.Message(ex, False)
            ' An unreadable version is treated as "update required".
            Return True
        End Try

    End Function

    ''' <summary>
    ''' The updater gets its two addresses from the user settings, the application name and
    ''' PfadUpdateCache as download folder. A malformed address string makes the Uri constructor
    ''' throw, and this method does not catch that. The Translator delegate routes the updater's
    ''' texts through Translate.
    ''' </summary>
    Public Shared Function CreateOnlineUpdater() As OnlineUpdater
        Dim tmpOnlineUpdater As New OnlineUpdater(
           New Uri(My.Settings.OnlineUpdate_InfoURI),
           New Uri(My.Settings.OnlineUpdate_ZipURI),
          ApplicationName, PfadUpdateCache)
        tmpOnlineUpdater.Translator = AddressOf Anwendung.Translate
        Return tmpOnlineUpdater
    End Function

    ''' <summary>
    ''' Obsolete with True turns every use into a compile error, so this property can no longer be
    ''' referenced; PfadEigeneDateien takes its place.
    ''' </summary>
    <Obsolete("AB, 2011-12-01: Bitte durch PfadEigeneDateien ersetzen.", True)>
    Private Shared ReadOnly Property PfadAnwendungsdaten() As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        End Get
    End Property

    ''' <summary>
    ''' Set only by ReadStartParameter, and only when the folder from the command line exists;
    ''' Nothing or empty means the documents folder is the base.
    ''' </summary>
    Private Shared _PfadEigeneDateien As String = Nothing
    ''' <summary>
    ''' Root of every working path and evaluated on each call, so ReadStartParameter has to run
    ''' before any path is used. CheckDatenPath calls it first for that reason.
    ''' </summary>
    Private Shared ReadOnly Property PfadEigeneDateien() As String
        Get
            If String.IsNullOrEmpty(_PfadEigeneDateien) Then
                Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Else
                Return _PfadEigeneDateien
            End If
        End Get
    End Property

    Public Shared ReadOnly Property Arbeitspfad() As String
        Get
            Return PfadEigeneDateien & cArbeitspfad
        End Get
    End Property

    ''' <summary>
    ''' Same folder as Arbeitspfad &amp; "\UpdateCache".
    ''' </summary>
    Public Shared ReadOnly Property PfadUpdateCache() As String
        Get
            Return PfadEigeneDateien & cArbeitspfad & cUpdateCache
        End Get
    End Property

    ''' <summary>
    ''' Getter: the configured project folder from Programm is used only if it is non-empty and
    ''' still exists; otherwise Arbeitspfad\Daten is returned, so a stale configured path falls back
    ''' without notice. Setter: a value equal to the default folder, ignoring case, is stored as ""
    ''' so the INI keeps following the base folder. Example: with base C:\Docs, the value
    ''' "c:\docs\EPINSTROM\DATEN" is stored as "". The result is written to the INI at once.
    ''' </summary>
    Public Shared Property Projektpfad() As String
        Get
            ' Programm.Projektpfad is only filled by ReadSettings or the setter. When Init calls
            ' CheckDatenPath before ReadSettings, this getter therefore yields the default folder.
            If String.IsNullOrEmpty(Programm.Projektpfad) Then
                Return Arbeitspfad & cVorgabeProjektPfad
            Else
                If FileIO.FileSystem.DirectoryExists(Programm.Projektpfad) Then
                    Return Programm.Projektpfad
                Else
                    Return Arbeitspfad & cVorgabeProjektPfad
                End If
            End If
        End Get
        Set(ByVal value As String)
            If UCase(Arbeitspfad() & cVorgabeProjektPfad) = UCase(value) Then
                Programm.Projektpfad = ""
            Else
                Programm.Projektpfad = value
            End If

            WriteProgrammIni("Projektpfad", Programm.Projektpfad)
        End Set
    End Property
    Public Shared ReadOnly Property Dokumentenpfad() As String
        Get
            Return Arbeitspfad & cDokumentenpfad

        End Get
    End Property

    Public Shared ReadOnly Property Exportpfad() As String
        Get
            Return Arbeitspfad & cExportpfad
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other folders, this one lies under the program's own folder and not under
    ''' Arbeitspfad.
    ''' </summary>
    Public Shared ReadOnly Property Bilderpfad() As String
        Get
            Return Anwendungspfad & cBildpfad
        End Get
    End Property
    Public Shared ReadOnly Property Temppfad() As String
        Get
            Return Arbeitspfad & cTemppfad
        End Get
    End Property
    Public Shared ReadOnly Property Datenbankpfad() As String
        Get
            Return Arbeitspfad & cDatenbankpfad
        End Get
    End Property
    ''' <summary>
    ''' Folder of the running process's main executable, recomputed on every call.
    ''' </summary>
    Public Shared ReadOnly Property Anwendungspfad() As String
        Get
            Dim AppPath As String = Path.GetDirectoryName(Process.GetCurrentProcess.MainModule.FileName)
            Return AppPath
        End Get
    End Property

    ''' <summary>
    ''' Daten folder shipped beside the executable; CheckDatenPath copies its files into Projektpfad
    ''' on every start without overwriting existing ones.
    ''' </summary>
    Public Shared ReadOnly Property Projektpfad_Erststart As String
        Get
            Return Anwendungspfad & cVorgabeProjektPfad
        End Get
    End Property

    Public Shared ReadOnly Property ElementBreite100 As Integer
        Get
            Return cElementBreite
        End Get
    End Property
    Public Shared ReadOnly Property PrintAnlagenplanBorder As Integer
        Get
            ' Half the element width: 100 / 2 gives 50. CInt rounds halves to even, so an odd
            ' width such as 101 would give 50.
            Return CInt(ElementBreite100 / 2)
        End Get
    End Property

    ''' <summary>
    ''' Hinweis, Warnung, Rueckfrage and Fehler share one pattern. Each builds a dlgMeldung of its
    ''' kind with the caption "&lt;ApplicationName&gt;: &lt;translated kind&gt;", sets the owner to
    ''' the given window or else Hauptfenster, and shows it modally. It then returns the button the
    ''' user pressed. Only the dialog kind and the default buttons differ: OK here, YesNo for
    ''' Rueckfrage.
    ''' </summary>
    Public Shared Function Hinweis(ByVal Meldung As String, Optional ByVal Beschreibung As String = "", Optional ByVal Buttons As System.Windows.MessageBoxButton = System.Windows.MessageBoxButton.OK, Optional ByVal Owner As System.Windows.Window = Nothing) As System.Windows.MessageBoxResult
        Dim dlg As New dlgMeldung(dlgMeldung.enmMeldungsdialog.Info, ApplicationName & ": " & Anwendung.Translate("Hinweis"), Meldung, Beschreibung, Buttons)
        If Owner Is Nothing Then
            dlg.Owner = Hauptfenster
        Else
            dlg.Owner = Owner
        End If
        dlg.ShowDialog()
        Return dlg.DialogButtonResult
    End Function

    Public Shared Function Warnung(ByVal Meldung As String, Optional ByVal Beschreibung As String = "", Optional ByVal Buttons As System.Windows.MessageBoxButton = System.Windows.MessageBoxButton.OK, Optional ByVal Owner As System.Windows.Window = Nothing) As System.Windows.MessageBoxResult

        Dim dlg As New dlgMeldung(dlgMeldung.enmMeldungsdialog.Warnung, ApplicationName & ": " & Anwendung.Translate("Warnung"), Meldung, Beschreibung, Buttons)
        If Owner Is Nothing Then
            dlg.Owner = Hauptfenster
        Else
            dlg.Owner = Owner
        End If
        dlg.ShowDialog()
        Return dlg.DialogButtonResult
    End Function

    Public Shared Function Rueckfrage(ByVal Meldung As String, Optional ByVal Beschreibung As String = "", Optional ByVal Buttons As System.Windows.MessageBoxButton = System.Windows.MessageBoxButton.YesNo, Optional ByVal Owner As System.Windows.Window = Nothing) As System.Windows.MessageBoxResult
        Dim dlg As New dlgMeldung(dlgMeldung.enmMeldungsdialog.Frage, ApplicationName & ": " & Anwendung.Translate("Rückfrage"), Meldung, Beschreibung, Buttons)
        If Owner Is Nothing Then
            dlg.Owner = Hauptfenster
        Else
            dlg.Owner = Owner
        End If
        dlg.ShowDialog()
        Return dlg.DialogButtonResult
    End Function

    ''' <summary>
    ''' Variant with a check box: the caller's IsChecked is the initial state and is written back
    ''' only when the dialog was not cancelled, so Cancel leaves the caller's value as it was.
    ''' </summary>
    Public Shared Function Rueckfrage(ByVal Meldung As String, ByVal CheckBoxMeldung As String, ByRef IsChecked As Boolean, Optional ByVal Beschreibung As String = "", Optional ByVal Owner As System.Windows.Window = Nothing) As System.Windows.MessageBoxResult
        Dim dlg As New dlgFrage(ApplicationName & ": " & Anwendung.Translate("Rückfrage"), Meldung, CheckBoxMeldung, IsChecked, Beschreibung)
        If Owner Is Nothing Then
            dlg.Owner = Hauptfenster
        Else
            dlg.Owner = Owner
        End If
        dlg.ShowDialog()
        If dlg.DialogButtonResult <> System.Windows.MessageBoxResult.Cancel Then
            IsChecked = dlg.IsChecked
        End If
        Return dlg.DialogButtonResult
    End Function

    Public Shared Function Fehler(ByVal Meldung As String, Optional ByVal Beschreibung As String = "", Optional ByVal Buttons As System.Windows.MessageBoxButton = System.Windows.MessageBoxButton.OK, Optional ByVal Owner As System.Windows.Window = Nothing) As System.Windows.MessageBoxResult
        Dim dlg As New dlgMeldung(dlgMeldung.enmMeldungsdialog.Fehler, ApplicationName & ": " & Anwendung.Translate("Fehler"), Meldung, Beschreibung, Buttons)
        If Owner Is Nothing Then
            dlg.Owner = Hauptfenster
        Else
            dlg.Owner = Owner
        End If
        dlg.ShowDialog()
        Return dlg.DialogButtonResult
    End Function


    ''' <summary>
    ''' Not a constant, but nothing in this class assigns it after startup.
    ''' </summary>
    Private Shared cElementBreite As Integer = 100
    Private Shared _isInited As Boolean = False
    Public Shared ReadOnly Property IsInitialized As Boolean
        Get
            Return _isInited
        End Get
    End Property


    ''' <summary>
    ''' Returns True at once after a successful run. A failed run leaves _isInited False, so the
    ''' next call repeats every step. The order matters: paths and files come first, then Resources
    ''' for translated texts, then the deferred start hint, then the INI settings. Hints shown on
    ''' failure before Resources exists appear in untranslated German.
    ''' </summary>
    Public Shared Function Init(OwnerWindow As System.Windows.Window) As Boolean
        If IsInitialized Then
            Return True
        End If

        ' Settings upgrade: copies user settings from a previous settings version and then clears
        ' and saves the flag, so later starts skip it.
        If (My.Settings.UpgradeProperties) Then
            My.Settings.Upgrade()
            My.Settings.UpgradeProperties = False
            My.Settings.Save()
        End If
        Try
            If CheckDatenPath() Then
                Resources = New clsResourcen(Modul_epINSTROM, Sprache, IsEntwicklungsmodus)

                ' Set by ReadStartParameter when the command-line folder was not found; it is
                ' shown only now, once an owner and translations are available.
                If _Hinweis IsNot Nothing Then
                    Hinweis(_Hinweis, , , OwnerWindow)
                End If

                If ReadSettings() Then
                    clsInitErrorDialog.SetErrorDialog()
                    ' Set only after every step has succeeded, which is what makes later calls
                    ' return early.
                    _isInited = True
                    Return True
                Else
                    Hinweis(Translate("Fehler beim Lesen der Einstellungen"), , , OwnerWindow)
                    Return False
                End If
            Else
                Hinweis(Translate("Fehler beim Einrichten des Arbeitsverzeichnises"), , , OwnerWindow)
                Return False
            End If
        Catch ex As Exception
            ' Any exception in the sequence is reduced to this generic hint and a False result.
            Hinweis(Translate("Fehler bei der Initialisierung"), , , OwnerWindow)
            Return False
        End Try
    End Function

    Private Shared _Hinweis As String = Nothing
    ''' <summary>
    ''' args(0) is the executable; an optional args(1) replaces the documents folder as base of all
    ''' working paths. Surrounding quotes are removed before the existence test.
    ''' </summary>
    Public Shared Function ReadStartParameter() As Boolean
        Try
            Dim args() As String = System.Environment.GetCommandLineArgs

            ' Only args(1) is looked at; further arguments are ignored.
            If args.Length > 1 Then
                Dim pfad As String = args(1)
                ' Example: an argument "D:\Daten" with its quotes becomes D:\Daten before
                ' Directory.Exists.
                If Left(pfad, 1) = """" Then
                    pfad = Mid(pfad, 2)
                End If
                If Right(pfad, 1) = """" Then
                    pfad = Mid(pfad, 1, Len(pfad) - 1)
                End If
                If Directory.Exists(pfad) Then
                    _PfadEigeneDateien = pfad
                Else
                    ' The base folder stays unchanged and the message keeps the raw argument with
                    ' its quotes. The function still returns True; it returns False only on an
                    ' exception.
                    _Hinweis = String.Format("Datenpfad {0} nicht gefunden!", args(1))
                End If
            End If
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Public Shared ReadOnly Property ApplicationName() As String
        Get
            Return My.Settings.ApplicationName
        End Get
    End Property

    Private Shared ReadOnly Property AppVersionDBCheck() As String
        Get
            Dim v As String
            v = System.Reflection.Assembly.GetEntryAssembly().GetName().Version().ToString

            If (v.EndsWith(".0") AndAlso v.Split("."c).Length() = 4) Then
                v = v.Substring(0, v.Length - 2)
            End If

            Return v
        End Get
    End Property

    Public Shared ReadOnly Property ApplicationVersion() As String
        Get
            Dim v As Version
            Dim tmpText As String

            v = System.Reflection.Assembly.GetEntryAssembly().GetName().Version()

            Dim sVersion As String = v.ToString

            If v.Major = 0 Then
                tmpText = Translate("Vorabversion") & " " & v.ToString(3)
            Else
                tmpText = Translate("Version") & " " & v.ToString(3)
            End If
            Return tmpText
        End Get
    End Property


    ''' <summary>
    ''' Reads the shared IsValidDemo and IsInvalidDemo flags, valid demo first. CheckRegistrierung
    ''' returns its results only through ByRef parameters, so these flags reflect whatever was
    ''' assigned to the properties.
    ''' </summary>
    Public Shared ReadOnly Property LizenzInfo() As String
        Get
            Dim tmpText As String
            If IsValidDemo Then
                tmpText = Translate("unregistrierte") & " " & Translate("Demo-Version")
            ElseIf IsInvalidDemo Then
                tmpText = Translate("abgelaufene") & " " & Translate("Demo-Version")
            Else
                tmpText = Translate("Lizenziert für") & ": " & RegisteredUser
            End If
            Return tmpText
        End Get
    End Property

    ''' <summary>
    ''' Same decision as LizenzInfo but yields the bare user name; LeseBenutzerdaten puts this text
    ''' into Benutzerdaten.Firma.
    ''' </summary>
    Public Shared ReadOnly Property FirmaInfo() As String
        Get
            Dim tmpText As String
            If IsValidDemo Then
                tmpText = Translate("unregistrierte") & " " & Translate("Demo-Version")
            ElseIf IsInvalidDemo Then
                tmpText = Translate("abgelaufene") & " " & Translate("Demo-Version")
            Else
                tmpText = RegisteredUser
            End If
            Return tmpText
        End Get
    End Property


    ''' <summary>
    ''' Untyped property, so it returns Object. It is True when the registration text contains
    ''' "Schulversion"; without a licence that text is "Nicht registriert", which gives False.
    ''' </summary>
    Public Shared ReadOnly Property Ausbildungsversion
        Get
            Return InStr(Registrierungsdaten, "Schulversion") > 0
        End Get
    End Property

    ''' <summary>
    ''' Lives in Arbeitspfad, so a base folder given on the command line also moves the INI.
    ''' </summary>
    Public Shared ReadOnly Property IniDatei() As String
        Get
            IniDatei = Path.Combine(Arbeitspfad, CStr(cSettingsFileName))
        End Get
    End Property
    Public Shared ReadOnly Property StartIniDatei() As String
        Get
            StartIniDatei = Path.Combine(Anwendungspfad, CStr(cStartFileName))
        End Get
    End Property
    Public Shared ReadOnly Property LogFileName() As String
        Get
            LogFileName = Path.Combine(Arbeitspfad, CStr(cLogFileName))
        End Get
    End Property
    Public Shared ReadOnly Property ReleaseDatei() As String
        Get
            ReleaseDatei = Path.Combine(Arbeitspfad, CStr(cReleaseDatei))
        End Get
    End Property

    ''' <summary>
    ''' Looks the text up through the default property of Resources. Before Init, or when
    ''' CheckDatenPath failed, the text comes back unchanged.
    ''' </summary>
    Public Shared Function Translate(ByVal text As String) As String
        If Resources IsNot Nothing Then
            Return Resources(text)
        End If

        Return text
    End Function

    ''' <summary>
    ''' Without Resources the arguments are still filled in with String.Format, so a text with bad
    ''' placeholders throws FormatException here.
    ''' </summary>
    Public Shared Function Translate(ByVal text As String, ParamArray args As Object()) As String
        If Resources IsNot Nothing Then
            Return Resources(text, args)
        End If

        Return String.Format(text, args)
    End Function

    Public Shared ReadOnly Property Benutzer As String
        Get
            Return cDatenbankBenutzer
        End Get
    End Property
    Public Shared ReadOnly Property Passwort As String
        Get
            Return cDatenbankPasswort
        End Get
    End Property

    ''' <summary>
    ''' Group file inside Datenbankpfad, next to the database files it belongs with.
    ''' </summary>
    Public Shared ReadOnly Property Gruppendatei As String
        Get
            Gruppendatei = Path.Combine(Datenbankpfad, cDatenbankGruppendatei)
        End Get
    End Property

    Public Shared ReadOnly Property ResourcenDatenbank As String
        Get
            Dim val As String
            val = Path.Combine(Datenbankpfad, cResourcenDatenbank)
            ResourcenDatenbank = val
        End Get
    End Property

    Public Shared ReadOnly Property KabelDatenbank As String
        Get
            Dim val As String
            val = Path.Combine(Datenbankpfad, cKabelDatenbank)
            KabelDatenbank = val
        End Get
    End Property

    Public Shared ReadOnly Property LeereDatenbank As String
        Get
            Return Path.Combine(Datenbankpfad, cLeereDatenbank)
        End Get
    End Property

    Public Shared ReadOnly Property AdresseDatenbank As String
        Get
            Return Path.Combine(Datenbankpfad, cAdresseDatenbank)
        End Get
    End Property
    Public Shared ReadOnly Property SchutzmodulDatenbank As String
        Get
            Return Path.Combine(Datenbankpfad, cSchutzmodulDatenbank)
        End Get
    End Property
    Public Shared ReadOnly Property VerbraucherDatenbank As String
        Get
            Return Path.Combine(Datenbankpfad, cVerbraucherDatenbank)
        End Get
    End Property
    Public Shared ReadOnly Property SelektivitaetDatenbank As String
        Get
            Return Path.Combine(Datenbankpfad, cSelektivitaetDatenbank)
        End Get
    End Property

    Public Shared ReadOnly Property QuerschnittDatenbank As String
        Get
            Return Path.Combine(Datenbankpfad, cQuerschnittDatenbank)
        End Get
    End Property

    Public Shared ReadOnly Property TrafoDatenbank As String
        Get
            Return Path.Combine(Datenbankpfad, cTrafoDatenbank)
        End Get
    End Property
    Public Shared ReadOnly Property MotorschutzDatenbank As String
        Get
            Return Path.Combine(Datenbankpfad, cMotorschutzDatenbank)
        End Get
    End Property

    ''' <summary>
    ''' Temp file named after the project's base name, e.g. D:\Projekte\Anlage.mdb maps to
    ''' Temppfad\Anlage.tmp. Projects with the same base name in different folders map to the same
    ''' temp file. DeleteAllTempFiles removes these files on the next start.
    ''' </summary>
    Public Shared Function ProjektTempFileName(ByVal DateiName As String) As String
        If String.IsNullOrEmpty(DateiName) Then
            Return Nothing
        Else
            Return Temppfad & "\" & Path.GetFileNameWithoutExtension(DateiName) & "." & Extension_TempFile
        End If
    End Function

    ''' <summary>
    ''' The backup stays next to the project: "Anlage.mdb" becomes "Anlage.bak". Empty input gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function ProjektBackupFileName(ByVal DateiName As String) As String
        If String.IsNullOrEmpty(DateiName) Then
            Return Nothing
        Else
            Return Path.ChangeExtension(DateiName, Extension_BackupFile)
        End If
    End Function


    ''' <summary>
    ''' Only tests whether the key "Outlook.Application" exists under HKEY_CLASSES_ROOT; the key is
    ''' closed at once. A registry error is reported and counts as not available.
    ''' </summary>
    Public Shared Function IsOutlookAvailable() As Boolean
        ' Check for Outlook
        Dim OutlookFound As Microsoft.Win32.RegistryKey
        Try
            OutlookFound = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Outlook.Application")
        Catch ex As Exception
            AppError.Message(ex, False)
            OutlookFound = Nothing
        End Try
        If OutlookFound IsNot Nothing Then
            OutlookFound.Close()
        End If
        Return OutlookFound IsNot Nothing
    End Function

    ''' <summary>
    ''' Holds a licence only after CheckRegistrierung ends in RegisteredUser. While it is Nothing,
    ''' Registrierungsdaten returns "Nicht registriert" and VaildSchulversion returns True.
    ''' </summary>
    Private Shared _BenutzerLizenz As Licence = Nothing
    ''' <summary>
    ''' Starts as the basic product code; CheckRegistrierung raises it to the commercial code for a
    ''' registered commercial licence or a valid demo.
    ''' </summary>
    Private Shared _ProduktKennung As String = ProduktCodeWohnung

    ''' <summary>
    ''' Firma comes from FirmaInfo; every other field is read from and written to the UserDaten
    ''' section of the INI.
    ''' </summary>
    Public Structure stcBenutzerdaten
        Public Firma As String
        Public Strasse As String
        Public Hausnummer As String
        Public PLZ As String
        Public Ort As String
        Public Telefon As String
        Public Fax As String
        Public eMail As String
        Public Bewilligung As String
    End Structure

    ''' <summary>
    ''' In-memory copy of the INI options read by ReadSettings; only some of them are written back
    ''' by WriteSettings.
    ''' </summary>
    Public Structure stcProgramm
        Public Projektpfad As String
        Public DebugAnzeige As Short
#Region "Check"
        Public CheckModell As Boolean
        Public CheckVisuals As Boolean
#End Region
#Region "Logging"
        Public NetzEditorLogFile As Boolean
        Public KnotenBezeichnung As Boolean
        Public ZweigBezeichnung As Boolean
        Public BMKBezeichnung As Boolean
        Public VerbraucherLeistung As Boolean
        Public VerbraucherBezeichnung As Boolean
        Public ObjektTyp As Boolean
        Public Abgangsnummern As Boolean
        Public VerteilerLeerInfoVerstecken As Boolean
#End Region
    End Structure
    ''' <summary>
    ''' Zero-initialized, with an empty Projektpfad and all flags False, until ReadSettings runs.
    ''' </summary>
    Public Shared Programm As stcProgramm
    Public Const CheckLizenz As Boolean = True

    ''' <summary>
    ''' Demo length in days, passed to each licence check and on the registration client's command
    ''' line.
    ''' </summary>
    Public Const TageDemoVersion As Integer = 25
    ''' <summary>
    ''' The literal "IP5G" in StartRegistrierung has the same value as this constant, so both must
    ''' change together.
    ''' </summary>
    Public Const ProduktCodeGewerbe As String = "IP5G"
    Public Const ProduktCodeWohnung As String = "IP5W"

    Public Shared ReadOnly Property ProduktKennung As String
        Get
            Return _ProduktKennung
        End Get
    End Property

    ''' <summary>
    ''' True only for the basic code; any other code, including an unknown one, lets KannGewerbebau
    ''' return True.
    ''' </summary>
    Public Shared ReadOnly Property IstBasisversion As Boolean
        Get
            Return ProduktKennung = ProduktCodeWohnung
        End Get
    End Property

    Public Shared ReadOnly Property KannGewerbebau As Boolean
        Get
            Return Not IstBasisversion

        End Get
    End Property

    Public Shared Sub HinweisBasisversion()
        Hinweis(Translate("Diese Funktion ist in der Basis-Version nicht verfügbar!"))
    End Sub

    Public Shared Sub HinweisGewerbeAnlage()
        Hinweis(Translate("Diese Gewerbeanlage kann mit der Basis-Version nicht geladen werden!"))
    End Sub

    Public Shared ReadOnly Property RegistrierteVersion As String
        Get
            Select Case ProduktKennung
                Case ProduktCodeGewerbe
                    Return "Gewerbebau"
                Case ProduktCodeWohnung
                    Return "Basisversion"
                Case Else
                    Return "unbekannte Version"
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Multi-line text built from the licence's user data, ending with the customer number after a
    ''' blank line.
    ''' </summary>
    Public Shared ReadOnly Property Registrierungsdaten As String
        Get

            If _BenutzerLizenz IsNot Nothing Then
                Dim user As UserData = _BenutzerLizenz.getUserData()
                Return (user.getUserName & vbCrLf + user.getUserSurname() & vbCrLf & user.getCompanyName() & vbCrLf + user.getCompanyDepartment() & vbCrLf + user.getUserAdress() & vbCrLf + user.getUserLocation() & vbCrLf + user.getUserEmail() & vbCrLf & vbCrLf + "Kundennummer: " + user.getUserID())
            End If

            Return "Nicht registriert"

        End Get
    End Property

    ''' <summary>
    ''' True without a licence and for any department text without "Schulversion". Otherwise
    ''' "Schulversion", "//", "bis" and spaces are removed, and what remains is read as a year.
    ''' "Schulversion bis" followed by a four-digit year is valid until the end of that year.
    ''' "Schulversion" alone leaves an empty string and gives False.
    ''' </summary>
    Private Shared ReadOnly Property VaildSchulversion As Boolean
        Get
            If _BenutzerLizenz Is Nothing Then
                Return True
            End If

            Dim tmpAbt As String = _BenutzerLizenz.getUserData().getCompanyDepartment()

            If InStr(tmpAbt, "Schulversion") > 0 Then
                tmpAbt = Replace(tmpAbt, "Schulversion", "")
                If tmpAbt <> "" Then
                    tmpAbt = Replace(tmpAbt, "//", "")
                    tmpAbt = Replace(tmpAbt, "bis", "")
                    tmpAbt = Replace(tmpAbt, " ", "")

                    Dim tmpJahr As Integer
                    ' Val reads only leading digits, so leftover text that is not a number gives
                    ' 0, which is below the current year and therefore invalid.
                    tmpJahr = CInt(Val(tmpAbt))
                    If tmpJahr < Year(Now) Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End Get
    End Property

    Private Shared _RegisteredUser As String
    Public Shared Property RegisteredUser As String
        Get
            Return _RegisteredUser
        End Get
        Set(ByVal value As String)
            _RegisteredUser = value
        End Set
    End Property

    Private Shared _RestDemotage As Integer
    Public Shared Property RestDemotage As Integer
        Get
            Return _RestDemotage
        End Get
        Set(ByVal value As Integer)
            _RestDemotage = value
        End Set
    End Property

    ''' <summary>
    ''' Assigned from outside; CheckRegistrierung only reports the demo state through its ByRef
    ''' parameters.
    ''' </summary>
    Private Shared _IsValidDemo As Boolean
    Public Shared Property IsValidDemo As Boolean
        Get
            Return _IsValidDemo
        End Get
        Set(ByVal value As Boolean)
            _IsValidDemo = value
        End Set
    End Property

    Private Shared _IsInvalidDemo As Boolean
    Public Shared Property IsInvalidDemo As Boolean
        Get
            Return _IsInvalidDemo
        End Get
        Set(ByVal value As Boolean)
            _IsInvalidDemo = value
        End Set
    End Property

    ''' <summary>
    ''' Start screen duration in milliseconds: 6 seconds for a valid demo, 2 seconds otherwise.
    ''' </summary>
    Public Shared ReadOnly Property StartInfoMilliseconds As Integer
        Get
            If IsValidDemo Then
                Return 6000
            Else
                Return 2000
            End If
        End Get
    End Property

    ''' <summary>
    ''' The date of the last successful demo check, stored encrypted in the user settings as an
    ''' eight-digit yyyyMMdd string. An empty or unreadable value, or any exception from decrypting
    ''' or parsing, yields today minus 100 days. A date that far in the past never trips the clock
    ''' test in CheckRegistrierung. The setter saves the settings immediately.
    ''' </summary>
    Private Shared Property LastRegistrationCheckDatum As DateTime
        Get
            Try
                Dim decr As String = Crypt.Decrypt(My.Settings.IP_LZCheck, "<CRYPT_KEY>")
                If decr.Trim = "" Then
                    Return DateTime.Today.AddDays(-100)
                End If

                Return New DateTime(CInt(decr.Substring(0, 4)), CInt(decr.Substring(4, 2)), CInt(decr.Substring(6, 2)))
            Catch ex As Exception
                Return DateTime.Today.AddDays(-100)

            End Try
        End Get
        Set(ByVal value As DateTime)
            My.Settings.IP_LZCheck = Crypt.Encrypt((value.Year.ToString("0000") & value.Month.ToString("00") & value.Day.ToString("00")), "<CRYPT_KEY>")
            My.Settings.Save()
        End Set
    End Property

    ''' <summary>
    ''' Determines the licence state and reports it through the ByRef parameters, which are reset
    ''' first. The commercial code is tried first and the basic code second; a new installation
    ''' starts a basic demo and is checked again. A valid demo then has to pass a clock test, and a
    ''' registered school licence has to pass its expiry year. Any failure starts the registration
    ''' client in forced mode. The return value is True only for a usable licence or demo.
    ''' </summary>
    Public Shared Function CheckRegistrierung(ByRef outLizenziertFuer As String, ByRef outIsValidDemo As Boolean, ByRef outIsInvalidDemo As Boolean, ByRef outRestDemotage As Integer) As Boolean

        Try
            Dim licServer As String = "teamVN_1"

            outRestDemotage = 0
            outLizenziertFuer = ""
            outIsValidDemo = False
            outIsInvalidDemo = False

            Dim regState As LicenceManager.enumRegState
            Dim newLicence As TEAM_RegCore.Licence = Nothing

            regState = LicenceManager.checkLicenceState(licServer, ProduktCodeGewerbe, TageDemoVersion, outLizenziertFuer, outRestDemotage, newLicence)
            If regState = LicenceManager.enumRegState.RegisteredUser Then
                _ProduktKennung = ProduktCodeGewerbe
            Else
                ' This second check replaces the state and out values of the first, so a
                ' commercial state other than RegisteredUser, such as a demo, is not kept.
                regState = LicenceManager.checkLicenceState(licServer, ProduktCodeWohnung, TageDemoVersion, outLizenziertFuer, outRestDemotage, newLicence)
                If regState = LicenceManager.enumRegState.RegisteredUser Then
                    _ProduktKennung = ProduktCodeWohnung
                End If
            End If

            If regState = LicenceManager.enumRegState.NewInstallation Then
                ' Without registry write access the program restarts elevated; restartAsAdmin
                ' always ends this process, so the demo start below runs only when access is
                ' available.
                If Not LicenceManager.isRegistryWritePermission() Then
                    restartAsAdmin()
                End If
                LicenceManager.startDemoMode(ProduktCodeWohnung)
                ' This re-check passes Nothing for the licence, so newLicence is not refilled.
                regState = LicenceManager.checkLicenceState(licServer, ProduktCodeWohnung, TageDemoVersion, outLizenziertFuer, outRestDemotage, Nothing)
            End If

            Dim regOK As Boolean = False
            ' Cleared before the mapping so that only RegisteredUser keeps a licence object.
            _BenutzerLizenz = Nothing

            Select Case regState
                Case LicenceManager.enumRegState.InvalidDemo
                    outIsInvalidDemo = True

                ' A valid demo is given the commercial product code, so demo users see the full
                ' feature set.
                Case LicenceManager.enumRegState.ValidDemo
                    regOK = True
                    _ProduktKennung = ProduktCodeGewerbe
                    outIsValidDemo = True

                Case LicenceManager.enumRegState.RegisteredUser
                    _BenutzerLizenz = newLicence
                    regOK = True

                ' WrongRegistration and a remaining NewInstallation leave regOK False, which
                ' starts the registration client below.
                Case LicenceManager.enumRegState.WrongRegistration

                Case LicenceManager.enumRegState.NewInstallation

            End Select

            If outIsValidDemo And regState = LicenceManager.enumRegState.ValidDemo Then

                Dim LicDatum = LastRegistrationCheckDatum

                If Date.Today < LicDatum Then
                    ' Both values are whole dates, so the difference is whole days and the 1.2
                    ' limit means at least 2 days. A stored date 2 days ahead of today turns the
                    ' demo invalid; 1 day ahead is tolerated.
                    If (LicDatum - Date.Today).TotalDays >= 1.2 Then
                        regState = LicenceManager.enumRegState.InvalidDemo
                        regOK = False
                        outIsValidDemo = False
                    End If
                End If
            End If

            If regOK = True Then
                ' Demos are unaffected here, because without a licence object VaildSchulversion
                ' returns True.
                If VaildSchulversion = False Then
                    regOK = False
                End If
            End If

            If (regOK = False) Then
                StartRegistrierung(True)
            ElseIf outIsValidDemo Then
                ' Stores today so that a later start can detect a clock set back before this date.
                LastRegistrationCheckDatum = Date.Today
                _ProduktKennung = ProduktCodeGewerbe
            End If

            Return regOK
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Launches TEAM_RegClient.exe from the program folder without waiting for it. The arguments
    ''' are product code, demo days, language, the forced flag and this program's quoted path, e.g.
    ''' IP5G 25 de True "&lt;path&gt;". On OS major version 6 or higher it always starts elevated
    ''' with the "runas" verb; below that, only when registry write access is missing. Errors from
    ''' the elevated start, such as a declined elevation prompt, are swallowed; errors from the
    ''' plain start reach the caller.
    ''' </summary>
    Public Shared Sub StartRegistrierung(Optional forcedReg As Boolean = False)
        Dim isWin7OrNewer As Boolean = False
        Dim isPermissionError As Boolean = False
        If System.Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso _
           System.Environment.OSVersion.Version.Major >= 6 Then
            isWin7OrNewer = True
        End If

        If isWin7OrNewer = False Then
            isPermissionError = Not LicenceManager.isRegistryWritePermission()
        Else
            isPermissionError = True
        End If

        Dim regFilename As String = Path.GetDirectoryName(Process.GetCurrentProcess.MainModule.FileName) & "\TEAM_RegClient.exe"

        ' A missing client shows an error dialog and returns without starting anything.
        If Not File.Exists(regFilename) Then
            Fehler("Datei nicht gefunden!" & vbCrLf & regFilename)
            Return
        End If

        If Not isPermissionError Then
            Process.Start(regFilename, "IP5G " & TageDemoVersion.ToString & " de " & forcedReg.ToString() & " """ & Process.GetCurrentProcess.MainModule.FileName & """")
        Else
            ' Start TEAM_RegClient.exe with admin-permission
            Dim elevatedProcessStartInfo As New ProcessStartInfo(regFilename, "IP5G " & TageDemoVersion.ToString & " de " & forcedReg.ToString() & " """ & Process.GetCurrentProcess.MainModule.FileName & """")
            elevatedProcessStartInfo.UseShellExecute = True
            elevatedProcessStartInfo.Verb = "runas" ' start as Administrator
            Try
                Process.Start(elevatedProcessStartInfo)
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Starts a new elevated instance of this executable with no arguments, so a base folder given
    ''' on the command line is not passed on. It then ends the current process with exit code -1,
    ''' even when the new start was refused.
    ''' </summary>
    Private Shared Sub restartAsAdmin()
        ' Create Process
        Dim elevatedProcessStartInfo As New ProcessStartInfo()
        elevatedProcessStartInfo.UseShellExecute = True
        elevatedProcessStartInfo.WorkingDirectory = Environment.CurrentDirectory
        elevatedProcessStartInfo.FileName = Process.GetCurrentProcess.MainModule.FileName
        elevatedProcessStartInfo.Verb = "runas" ' start as Administrator

        Try
            Process.Start(elevatedProcessStartInfo)
        Catch ex As Exception
        End Try

        Environment.Exit(-1) ' Close Programm

    End Sub


    ' aus IP_StartUp in Arbeitspfad verschoben 30.8.2005
    Private Shared Function ReadSettings() As Boolean
        ' Fills Programm from the INI, using each default when an entry is missing. Flag entries
        ' read as True for any value other than "0". A non-numeric DebugAnzeige makes CShort
        ' throw, which fails the whole read and makes Init report an error. CheckVisuals has no
        ' entry of its own and follows CheckModell. The Projektpfad read here is what the
        ' Projektpfad getter later checks for existence.
        Try
            Dim Ini As New clsIniFile(IniDatei)
            With Programm
                .Projektpfad = Ini.GetIniEntry("Programm", "Projektpfad", "")

                .NetzEditorLogFile = Ini.GetIniEntry("Programm", "NetzEditorLog", "1") <> "0"
                .DebugAnzeige = CShort(Ini.GetIniEntry("Programm", "DebugAnzeige", "0"))
                .CheckModell = Ini.GetIniEntry("Programm", "Check", "1") <> "0"
                .CheckVisuals = .CheckModell

                .VerteilerLeerInfoVerstecken = Ini.GetIniEntry("Programm", "VerteilerLeerInfoVerstecken", "0") <> "0"

                .BMKBezeichnung = Ini.GetIniEntry("Bezeichnungen", "BMK", "0") <> "0"
                .KnotenBezeichnung = Ini.GetIniEntry("Bezeichnungen", "Knoten", "1") <> "0"
                .VerbraucherLeistung = Ini.GetIniEntry("Bezeichnungen", "VerbraucherLeistung", "1") <> "0"
                .Abgangsnummern = Ini.GetIniEntry("Bezeichnungen", "Abgangsnummern", "0") <> "0"
                .ZweigBezeichnung = Ini.GetIniEntry("Bezeichnungen", "Zweig", "0") <> "0"
                .VerbraucherBezeichnung = Ini.GetIniEntry("Bezeichnungen", "Verbraucher", "0") <> "0"
                .ObjektTyp = Ini.GetIniEntry("Bezeichnungen", "Objekt", "0") <> "0"

            End With

            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes only the label flags and VerteilerLeerInfoVerstecken; NetzEditorLog, DebugAnzeige and
    ''' Check are only ever read, and Projektpfad is written by its own setter. There is no Try
    ''' here, so INI errors reach the caller.
    ''' </summary>
    Public Shared Sub WriteSettings()
        Dim Ini As New clsIniFile(IniDatei)
        With Programm

            Ini.SetIniEntry("Programm", "VerteilerLeerInfoVerstecken", IIf(.VerteilerLeerInfoVerstecken, "1", "0"))

            Ini.SetIniEntry("Bezeichnungen", "BMK", IIf(.BMKBezeichnung, "1", "0"))
            Ini.SetIniEntry("Bezeichnungen", "Knoten", IIf(.KnotenBezeichnung, "1", "0"))
            Ini.SetIniEntry("Bezeichnungen", "Abgangsnummern", IIf(.Abgangsnummern, "1", "0"))
            Ini.SetIniEntry("Bezeichnungen", "VerbraucherLeistung", IIf(.VerbraucherLeistung, "1", "0"))
            Ini.SetIniEntry("Bezeichnungen", "Zweig", IIf(.ZweigBezeichnung, "1", "0"))
            Ini.SetIniEntry("Bezeichnungen", "Verbraucher", IIf(.VerbraucherBezeichnung, "1", "0"))
            Ini.SetIniEntry("Bezeichnungen", "Objekt", IIf(.ObjektTyp, "1", "0"))
        End With
    End Sub
    ' aus IP_StartUp 6.9.2005
    Public Shared Function LeseBenutzerdaten() As Boolean
        ' Firma is taken from FirmaInfo, which depends on the licence flags and RegisteredUser, so
        ' it should be called after those are set; WriteBenutzerdaten does not store Firma.
        Try
            Dim Ini As New clsIniFile(IniDatei)
            With Benutzerdaten
                .Firma = FirmaInfo
                .Strasse = Ini.GetIniEntry("UserDaten", "Strasse", "")
                .Hausnummer = Ini.GetIniEntry("UserDaten", "Hausnummer", "")
                .PLZ = Ini.GetIniEntry("UserDaten", "PLZ", "")
                .Ort = Ini.GetIniEntry("UserDaten", "Ort", "")
                .Telefon = Ini.GetIniEntry("UserDaten", "Telefon", "")
                .Fax = Ini.GetIniEntry("UserDaten", "Fax", "")
                .eMail = Ini.GetIniEntry("UserDaten", "eMail", "")
                .Bewilligung = Ini.GetIniEntry("UserDaten", "Bewilligung", "")
            End With

            Return True

        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes a single entry to the Programm section; errors are reported and not thrown.
    ''' </summary>
    Public Shared Sub WriteProgrammIni(ByVal Entry As String, ByVal Wert As String)
        Try
            Dim Ini As New clsIniFile(IniDatei)
            Ini.SetIniEntry("Programm", Entry, Wert)
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    Public Shared Function WriteBenutzerdaten() As Boolean
        Try
            Dim Ini As New clsIniFile(IniDatei)
            With Benutzerdaten
                Ini.SetIniEntry("UserDaten", "Strasse", .Strasse)
                Ini.SetIniEntry("UserDaten", "Hausnummer", .Hausnummer)
                Ini.SetIniEntry("UserDaten", "PLZ", .PLZ)
                Ini.SetIniEntry("UserDaten", "Ort", .Ort)
                Ini.SetIniEntry("UserDaten", "Telefon", .Telefon)
                Ini.SetIniEntry("UserDaten", "Fax", .Fax)
                Ini.SetIniEntry("UserDaten", "eMail", .eMail)
                Ini.SetIniEntry("UserDaten", "Bewilligung", .Bewilligung)
            End With
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function


    ' aus IP_StartUp 7.9.2005
    Public Shared Function CheckDatenPath() As Boolean

        ' Builds the working tree under Arbeitspfad and decides whether the bundled database and
        ' interface files are copied. They are copied when the Datenbank folder is new,
        ' Release.txt is missing, or its first line differs from AppVersionDBCheck. In that case
        ' the copies overwrite existing files in Datenbankpfad and the Interface folder.
        ' Release.txt is written only after both copies succeed, so a failed copy is retried on
        ' the next start.
        Try
            Dim kopiereAllgemeineDateien As Boolean

            ' Runs first so that every path below already uses a command-line base folder; its
            ' result is ignored.
            ReadStartParameter()

            If Not Directory.Exists(Arbeitspfad) Then
                Directory.CreateDirectory(Arbeitspfad)
            End If

            If Directory.Exists(Datenbankpfad) Then
                If File.Exists(ReleaseDatei) Then
                    Dim ReleaseDateiReader As StreamReader = New StreamReader(ReleaseDatei)
                    Dim sRelease As String = ReleaseDateiReader.ReadLine
                    ReleaseDateiReader.Close()

                    kopiereAllgemeineDateien = sRelease <> AppVersionDBCheck
                Else
                    kopiereAllgemeineDateien = True
                End If
            Else
                Directory.CreateDirectory(Datenbankpfad)

                ' Returns False when the database folder still does not exist after the create
                ' call.
                If Not Directory.Exists(Datenbankpfad) Then
                    Return False
                End If

                kopiereAllgemeineDateien = True
            End If

            If Not Directory.Exists(Projektpfad) Then
                Directory.CreateDirectory(Projektpfad)
            End If

            If Not Directory.Exists(Dokumentenpfad) Then
                Directory.CreateDirectory(Dokumentenpfad)
            End If

            If Not Directory.Exists(Exportpfad) Then
                Directory.CreateDirectory(Exportpfad)
            End If

            If Not Directory.Exists(Temppfad) Then
                Directory.CreateDirectory(Temppfad)
            End If

            DeleteAllTempFiles()

            ' Adds sample project files on every start without overwriting; its result is ignored,
            ' so a missing source folder is reported but does not stop startup.
            CopyFiles(Projektpfad_Erststart, Projektpfad, False)

            If kopiereAllgemeineDateien Then
                If Not (CopyFiles(Anwendungspfad + cDatenbankpfad, Datenbankpfad, True)) Then
                    Return False
                End If
                If Not (CopyFiles(Anwendungspfad + cInterface, Arbeitspfad + cInterface, True)) Then
                    Return False
                End If

                Dim ReleaseDateiWriter As StreamWriter = New StreamWriter(ReleaseDatei, False)
                ReleaseDateiWriter.WriteLine(AppVersionDBCheck)
                ReleaseDateiWriter.Close()

            End If

            Return True

        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ' aus IP_StartUp 6.9.2005
    Private Shared Function CopyFiles(ByVal QuellPfad As String, ByVal ZielPfad As String, ByVal Overwrite As Boolean) As Boolean

        ' Copies the top-level files of QuellPfad into ZielPfad and creates ZielPfad first;
        ' subfolders are not copied. With Overwrite every file is replaced, without it only
        ' missing files are copied. The first failing file stops the loop, files already copied
        ' stay in place, and the error message names that file's source and target. A missing
        ' source folder fails in GetFiles, before any names are set.
        Dim FileArray() As String
        Dim cpt As Integer
        Dim QuellDatei As String = ""
        Dim ZielDatei As String = ""

        Try
            If Not Directory.Exists(ZielPfad) Then
                Directory.CreateDirectory(ZielPfad)
            End If

            FileArray = Directory.GetFiles(QuellPfad)

            ' An empty source folder gives an empty array, so the loop does not run and the result
            ' is True.
            Dim ersterIndex As Integer = FileArray.GetLowerBound(0)

            Dim ZeichenFile As FileInfo
            For cpt = ersterIndex To FileArray.GetUpperBound(0)
                ZeichenFile = New FileInfo(FileArray(cpt))
                QuellDatei = FileArray(cpt)
                ZielDatei = ZielPfad + "\" + ZeichenFile.Name

                If (Overwrite) OrElse Not File.Exists(ZielDatei) Then
                    File.Copy(QuellDatei, ZielDatei, Overwrite)
                End If
            Next cpt
            Return True

        Catch ex As Exception
            AppError.Message(ex, "Quelle: " + QuellDatei + vbCrLf + "Ziel:" + ZielDatei, False)
            Return False
        End Try

    End Function

#End Region
End Class
