Imports System.IO
Imports System.Reflection


''' <summary>
''' Runs a two-phase update. It first downloads a small XML info file and compares it with the
''' running assembly. On request it then downloads a zip, extracts it into the cache's Update folder
''' and launches setup.exe from there. One FileDownloader serves both phases, and _state tells its
''' callbacks which phase they belong to.
''' </summary>
Public Class OnlineUpdater

    ''' <summary>
    ''' Written into files made by CreateUpdateInfo and must match exactly in canInstall, so online
    ''' info carrying any other updater version is never installable.
    ''' </summary>
    Private Const UPDATER_VERSION As String = "1"
    ''' <summary>
    ''' The trailing backslash lets UpdateSetupExe append "setup.exe" by plain concatenation.
    ''' </summary>
    Private Const UPDATE_FOLDER As String = "Update\"

    ''' <summary>
    ''' New downloads may start only in Idle; Checking and Updating tell the downloader callbacks
    ''' which family of events to raise.
    ''' </summary>
    Public Enum DownloaderState
        Checking = 0
        Updating = 1
        Idle = 2
    End Enum

    Private _uriUpdateInfo As Uri
    Private _uriUpdateZip As Uri
    Private _state As DownloaderState = DownloaderState.Idle
    Private _updateCachePath As String

    ''' <summary>
    ''' Reset to False when each download starts and set only after a zip download completes, from
    ''' whether the zip file exists.
    ''' </summary>
    Private _isUpdateZipDownloaded As Boolean = False
    Private _infoLocal As UpdateInfo
    Private _infoOnline As UpdateInfo

    Private _downloader As FileDownloader
    ''' <summary>
    ''' Caller object passed to CheckForUpdateAsync or InstallUpdateAsync and handed back unchanged
    ''' in every event of that operation; the next start overwrites it.
    ''' </summary>
    Private _param As Object

#Region "Events"

    Public Delegate Sub UpdateCheckSuccessfulEventHandler(ByVal updater As OnlineUpdater, ByVal updateAvailable As Boolean, ByVal param As Object)
    Public Delegate Sub UpdateCheckFailedEventHandler(ByVal ex As Exception, ByVal param As Object)
    Public Delegate Sub UpdateFailedEventHandler(ByVal ex As Exception, ByVal param As Object)
    Public Delegate Sub UpdateCancelledEventHandler(ByVal msg As String, ByVal param As Object)
    Public Delegate Sub UpdateDownloadProgressEventHandler(ByVal percentDone As Integer, ByVal state As FileDownloader.DownloadState, ByVal param As Object)

    Public Event UpdateCheckSuccessful As UpdateCheckSuccessfulEventHandler
    Public Event UpdateCheckFailed As UpdateCheckFailedEventHandler
    Public Event UpdateFailed As UpdateFailedEventHandler
    Public Event UpdateCancelled As UpdateCancelledEventHandler
    Public Event UpdateDownloadProgress As UpdateDownloadProgressEventHandler

#End Region

#Region "Properties"

    Public ReadOnly Property UriUpdateInfo As Uri
        Get
            Return _uriUpdateInfo
        End Get
    End Property

    Public ReadOnly Property IsIdle As Boolean
        Get
            Return (_state = DownloaderState.Idle)
        End Get
    End Property

    Public ReadOnly Property HasOnlineInfo As Boolean
        Get
            Return (_infoOnline IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property UpdateInfoLocal As UpdateInfo
        Get
            Return _infoLocal
        End Get
    End Property

    Public ReadOnly Property UpdateInfoOnline As UpdateInfo
        Get
            Return _infoOnline
        End Get
    End Property

    Public ReadOnly Property IsUpdateAvailable As Boolean
        Get
            ' Re-evaluated on each read against the last fetched online info, so it is False
            ' before any successful check.
            Return canInstall(_infoOnline)
        End Get
    End Property

    Public ReadOnly Property UpdateCachePath As String
        Get
            Return _updateCachePath
        End Get
    End Property

    Private ReadOnly Property DownloadPathUpdateInfo As String
        Get
            ' Cache path plus the last segment of the URI path, e.g. cache "C:\Cache\" and URI
            ' ".../upd/info.xml?x=1" give "C:\Cache\info.xml", since AbsolutePath drops the query.
            Return UpdateCachePath & Path.GetFileName(_uriUpdateInfo.AbsolutePath)
        End Get
    End Property

    Public ReadOnly Property DownloadPathZip As String
        Get
            Return UpdateCachePath & Path.GetFileName(_uriUpdateZip.AbsolutePath)
        End Get
    End Property

    Private ReadOnly Property UpdateSetupExe As String
        Get
            ' E.g. cache "C:\Cache\" gives "C:\Cache\Update\setup.exe", where unzipDownloadShell32
            ' places the extracted files.
            Return Path.Combine(UpdateCachePath, UPDATE_FOLDER) & "setup.exe"
        End Get
    End Property

    Public ReadOnly Property IsUpdateZipDownloaded As Boolean
        Get
            Return _isUpdateZipDownloaded
        End Get
    End Property

#End Region

#Region "Translation"

    Private _Translator As clsTools.TranslateDelegate
    Public Property Translator As clsTools.TranslateDelegate
        Get
            Return _Translator
        End Get
        Set(value As clsTools.TranslateDelegate)
            _Translator = value
        End Set
    End Property

#End Region

    Public Sub New(ByVal uriUpdateInfo As Uri, ByVal uriUpdateZip As Uri, _
                   ByVal appName As String, ByVal updateCache As String)
        _uriUpdateInfo = uriUpdateInfo
        _uriUpdateZip = uriUpdateZip
        ' Local info uses the entry assembly's version cut to three fields, e.g. "1.4.2", which
        ' canInstall compares with the online version.
        _infoLocal = New UpdateInfo(UPDATER_VERSION, appName, GetAppVersion(3))
        ' The separator is appended so the path properties can concatenate file names directly,
        ' and the folder is created up front so downloads have a target.
        _updateCachePath = updateCache & Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(_updateCachePath)

        _downloader = New FileDownloader
        ' The downloader reports back only through these delegates; each handler routes by _state.
        _downloader.DownloadProgress = AddressOf _downloader_Progress
        _downloader.DownloadSuccess = AddressOf _downloader_Success
        _downloader.DownloadCancelled = AddressOf _downloader_Cancelled
        _downloader.DownloadError = AddressOf _downloader_Error
        ' Defaults to a no-op translator so messages are usable before a caller assigns one.
        Me.Translator = AddressOf clsTools.TranslateNoOp
    End Sub

#Region "XML/UpdateInfo"

    ''' <summary>
    ''' Writes the local app's info in the same layout getUpdateInfo reads, i.e. a root UpdateInfo
    ''' with Application and UpdaterVersion attributes and a Version child holding Value.
    ''' </summary>
    Public Sub CreateUpdateInfo(ByVal pathTarget As String)
        Dim xdoc As XDocument = New XDocument()
        xdoc.Declaration = New XDeclaration("1.0", "UTF-8", Nothing)

        Dim xUpdateInfo As XElement = <UpdateInfo Application=<%= _infoLocal.AppName %> UpdaterVersion=<%= _infoLocal.UpdaterVersion %>>
                                              <Version Value=<%= _infoLocal.AppVersion %>/>
                                          </UpdateInfo>
        xdoc.Add(xUpdateInfo)

        ' Passing False for append overwrites any existing file at pathTarget.
        Using sw As StreamWriter = New StreamWriter(pathTarget, False, Text.Encoding.UTF8)
            xdoc.Save(sw)
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file is missing, the XML is malformed or the root or Version
    ''' element is absent; a missing attribute yields a Nothing field, which canInstall then
    ''' rejects.
    ''' </summary>
    Private Function getUpdateInfo(ByVal pathInfo As String) As UpdateInfo
        Try
            Dim version, app, vAppStr As String
            Using sr As StreamReader = New StreamReader(pathInfo, Text.Encoding.UTF8)
                Dim xdoc As XDocument = XDocument.Load(sr)
                Dim xui As XElement = xdoc.Element("UpdateInfo")
                version = CStr(xui.Attribute("UpdaterVersion"))
                app = CStr(xui.Attribute("Application"))
                vAppStr = CStr(xui.Element("Version").Attribute("Value"))

            End Using

            Return New UpdateInfo(version, app, vAppStr)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' True only if the updater version and app name match and the online version is strictly
    ''' newer, e.g. local "1.4.2" vs online "1.5.0" gives CompareTo &lt; 0 and so True, while equal
    ''' versions or an unparseable string give False.
    ''' </summary>
    Private Function canInstall(ByVal info As UpdateInfo) As Boolean
        If (info Is Nothing) Then
            Return False
        ElseIf (info.UpdaterVersion <> UPDATER_VERSION) Then
            Return False
        ElseIf (info.AppName <> _infoLocal.AppName) Then
            Return False
        End If

        Try
            Dim vOnline As Version = Version.Parse(info.AppVersion)
            Return (Version.Parse(_infoLocal.AppVersion).CompareTo(vOnline) < 0)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the version string of the running application.
    ''' </summary>
    Public Function GetAppVersion(ByVal fields As Integer) As String
        ' Version.ToString(fields) throws if fields exceeds the components the version defines;
        ' the constructor asks for 3.
        Return Assembly.GetEntryAssembly().GetName().Version.ToString(fields)
    End Function

    Public Sub _downloader_Progress(ByVal percentDone As Integer, state As FileDownloader.DownloadState)
        ' Only zip download progress is forwarded; progress while fetching the info file is not
        ' reported.
        If (_state = DownloaderState.Updating) Then
            RaiseEvent UpdateDownloadProgress(percentDone, state, _param)
        End If
    End Sub

    Private Sub _downloader_Success(ByVal finalState As FileDownloader.DownloadState)
        ' _state is captured and reset to Idle before dispatch, so handlers and event subscribers
        ' can start a new operation, e.g. InstallUpdateAsync from UpdateCheckSuccessful, without
        ' hitting the busy exception.
        Dim st As DownloaderState = _state
        _state = DownloaderState.Idle

        Select Case st
            Case DownloaderState.Checking
                handleCheckSuccess()
            Case DownloaderState.Updating
                handleZipDownloadSuccess()
        End Select
    End Sub

    Public Sub _downloader_Cancelled()
        ' A cancel arriving while Idle is ignored; a cancelled check is reported as a failed check
        ' carrying an exception rather than through UpdateCancelled.
        Select Case _state
            Case DownloaderState.Checking
                _state = DownloaderState.Idle
                RaiseEvent UpdateCheckFailed(New Exception(Me.Translator("Die Update-Prüfung wurde abgebrochen.")), _param)

            Case DownloaderState.Updating
                _state = DownloaderState.Idle
                RaiseEvent UpdateCancelled(Me.Translator("Download abgebrochen."), _param)
        End Select
    End Sub

    Public Sub _downloader_Error(ByVal e As Exception)
        ' Same capture-then-reset order as _downloader_Success, so a subscriber may restart from
        ' inside the failure event.
        Dim st As DownloaderState = _state
        _state = DownloaderState.Idle
        Select Case st
            Case DownloaderState.Checking
                RaiseEvent UpdateCheckFailed(e, _param)
            Case DownloaderState.Updating
                RaiseEvent UpdateFailed(e, _param)
        End Select
    End Sub

#Region "Install Update"

    ''' <summary>
    ''' Throws while another download runs; the result arrives later through _downloader_Success and
    ''' then handleCheckSuccess, or through the error or cancel handlers.
    ''' </summary>
    Public Sub CheckForUpdateAsync(ByVal param As Object)
        If (Not IsIdle) Then
            Throw New Exception(Me.Translator("Es läuft bereits ein Download-Vorang."))
        End If
        _isUpdateZipDownloaded = False

        _downloader.StartAsync(_uriUpdateInfo, DownloadPathUpdateInfo)
        _param = param
        _state = DownloaderState.Checking
    End Sub

    Private Sub handleCheckSuccess()
        Dim info As UpdateInfo = getUpdateInfo(DownloadPathUpdateInfo)
        Dim canInst As Boolean = (info IsNot Nothing AndAlso canInstall(info))

        ' The downloaded info file is removed in every case once parsed; delete errors are ignored
        ' because the parsed values are already held.
        Try : System.IO.File.Delete(DownloadPathUpdateInfo) : Catch ex As Exception : End Try

        ' Replaced even with Nothing when parsing failed, so HasOnlineInfo then becomes False.
        _infoOnline = info
        RaiseEvent UpdateCheckSuccessful(Me, canInst, _param)
    End Sub

    ''' <summary>
    ''' Does not require a prior check; it downloads the zip unconditionally and the result arrives
    ''' through handleZipDownloadSuccess.
    ''' </summary>
    Public Sub InstallUpdateAsync(ByVal param As Object)
        If (Not IsIdle) Then
            Throw New Exception(Me.Translator("Es läuft bereits ein Download-Vorang."))
        End If
        _isUpdateZipDownloaded = False

        _downloader.StartAsync(_uriUpdateZip, DownloadPathZip)
        _param = param
        _state = DownloaderState.Updating
    End Sub

    Public Sub CancelInstallAsync()
        ' Only an active download is cancelled; the outcome is reported through
        ' _downloader_Cancelled.
        If (_downloader.IsDownloading) Then
            _downloader.CancelAsync()
        End If
    End Sub

    Private Sub handleZipDownloadSuccess()
        ' Reflects only the zip file's presence, so it can be True even if extraction below fails.
        _isUpdateZipDownloaded = IO.File.Exists(DownloadPathZip)

        Try
            unzipDownloadShell32()
            ' startSetup ends the process, so UpdateFailed is raised only when extraction, the
            ' setup.exe check or the launch itself throws.
            If (Not verifyDownload()) Then
                Throw New Exception(Me.Translator("Es wurde nach dem Entpacken keine Setup-Datei gefunden."))
            End If
            startSetup()
        Catch ex As Exception
            RaiseEvent UpdateFailed(ex, _param)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the Shell32 COM namespace to copy each top-level item of the zip into the Update
    ''' folder; any failure is rethrown with a translated message and the original as inner
    ''' exception.
    ''' </summary>
    Private Sub unzipDownloadShell32()
        Try
            Dim shell As Shell32.Shell = New Shell32.Shell

            Dim folder As String = Path.Combine(UpdateCachePath, UPDATE_FOLDER)
            IO.Directory.CreateDirectory(folder)

            Dim zipFile As Shell32.Folder = shell.NameSpace(DownloadPathZip)
            Dim destination As Shell32.Folder = shell.NameSpace(folder)
            For Each item As Shell32.FolderItem In zipFile.Items
                destination.CopyHere(item, 20)
            Next

        Catch ex As Exception
            Throw New Exception(Me.Translator("Fehler beim Entpacken der Zip-Datei."), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Extracts through System.IO.Packaging instead, e.g. part URI "/bin/app.dll" becomes
    ''' "bin\app.dll" under the Update folder, creating subfolders as needed.
    ''' </summary>
    Private Sub unzipDownloadPackaging()
        Try
            Dim folder As String = Path.Combine(UpdateCachePath, UPDATE_FOLDER)
            IO.Directory.CreateDirectory(folder)

            Dim zipFile As IO.Packaging.Package = IO.Packaging.Package.Open(DownloadPathZip, IO.FileMode.Open, IO.FileAccess.ReadWrite)
            For Each part As IO.Packaging.ZipPackagePart In zipFile.GetParts()
                Dim relPath As String = part.Uri.OriginalString.Replace("/"c, Path.DirectorySeparatorChar)
                If (relPath.StartsWith(Path.DirectorySeparatorChar)) Then
                    relPath = relPath.TrimStart(Path.DirectorySeparatorChar)
                End If
                Dim pathPart As String = Path.Combine(folder, relPath)
                Directory.CreateDirectory(Path.GetDirectoryName(pathPart))

                ' FileMode.Create overwrites a file left by an earlier extraction.
                Using partStream As IO.FileStream = New FileStream(pathPart, FileMode.Create, FileAccess.ReadWrite)
                    Using compStream As IO.Stream = part.GetStream()
                        Dim nLen = 4096
                        Dim b As Byte() = New Byte(nLen - 1) {}
                        Dim read = 0
                        ' Copies in 4096-byte blocks until Read returns 0, writing only the bytes
                        ' actually read.
                        Do

                            read = compStream.Read(b, 0, nLen)

                            If read > 0 Then
                                partStream.Write(b, 0, read)
                            End If

                        Loop While read > 0
                    End Using
                End Using
            Next
            zipFile.Close()


        Catch ex As Exception
            Throw New Exception(Me.Translator("Fehler beim Entpacken der Zip-Datei."), ex)
        End Try


    End Sub

    Private Function verifyDownload() As Boolean
        ' Success means only that setup.exe exists at the expected path; its contents are not
        ' examined.
        Return IO.File.Exists(UpdateSetupExe)
    End Function

    Private Sub startSetup()
        Process.Start(UpdateSetupExe)
        ' The running application terminates with exit code -1 right after launching setup,
        ' without waiting for it.
        Environment.Exit(-1)
    End Sub

#End Region

    ''' <summary>
    ''' Deleting a missing file does not throw, but any other failure silently skips the remaining
    ''' steps; the Update folder is removed only when it still holds setup.exe.
    ''' </summary>
    Public Sub ClearUpdateCache()
        Try
            IO.File.Delete(DownloadPathUpdateInfo)
            IO.File.Delete(DownloadPathZip)
            Dim folderUnzip As String = Path.Combine(UpdateCachePath, UPDATE_FOLDER)
            If (IO.File.Exists(folderUnzip & "setup.exe")) Then
                IO.Directory.Delete(folderUnzip, True)
            End If
        Catch ex As Exception : End Try
    End Sub

End Class
