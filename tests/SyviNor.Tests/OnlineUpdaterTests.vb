Imports System.IO.Compression
Imports System.Threading

''' <summary>
''' The update server's stand-in: a local folder with the info XML and the zip, reached by file:// URIs.
''' </summary>
Public Class OnlineUpdaterTests

    ''' <summary>
    ''' The downloader reports through the caller's context; this one runs the reports on the test
    ''' thread while it waits, as the program's UI thread does.
    ''' </summary>
    Private Class UiKontext
        Inherits SynchronizationContext
        ''' <summary>
        ''' Post only queues callbacks; they run when Warten drains the queue on the test thread.
        ''' </summary>
        Private ReadOnly _Auftraege As New Concurrent.BlockingCollection(Of Action)
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            _Auftraege.Add(Sub() d(state))
        End Sub
        Public Function Warten(ByVal Fertig As ManualResetEventSlim) As Boolean
            ' Polls in 100 ms steps for at most 20 s and returns whether Fertig was set, so a
            ' stalled updater fails the assert instead of hanging.
            Dim Ende As Date = Now.AddSeconds(20)
            Dim Auftrag As Action = Nothing
            While Not Fertig.IsSet AndAlso Now < Ende
                If _Auftraege.TryTake(Auftrag, 100) Then Auftrag()
            End While
            Return Fertig.IsSet
        End Function
    End Class

    Private ReadOnly _Kontext As New UiKontext
    ''' <summary>
    ''' A Guid makes the folder unique, because xUnit creates a new class instance for each test.
    ''' </summary>
    Private ReadOnly _Server As String = Path.Combine(Path.GetTempPath(), "upd_" & Guid.NewGuid.ToString("N"))

    Private Function NeuerUpdater(ByVal Info As String) As OnlineUpdater
        ' Set on the test thread before the updater starts any async work, so its reports land in
        ' _Kontext's queue.
        SynchronizationContext.SetSynchronizationContext(_Kontext)
        Directory.CreateDirectory(_Server)
        Dim Zip As String = Path.Combine(_Server, "update.zip")
        ' The zip holds a single entry, Update/liesmich.txt, whose text is "neu".
        Using a As ZipArchive = ZipFile.Open(Zip, ZipArchiveMode.Create)
            Using w As New StreamWriter(a.CreateEntry("Update/liesmich.txt").Open())
                w.Write("neu")
            End Using
        End Using
        ' The info file need not exist yet; each test writes it after this call.
        Return New OnlineUpdater(New Uri(Path.Combine(_Server, Info)), New Uri(Zip), "Test", Path.Combine(_Server, "cache"))
    End Function

    <Fact>
    Public Sub Eigene_Version_ist_kein_Update()
        Dim u As OnlineUpdater = NeuerUpdater("info.xml")
        ' The info file written here describes the running application, so the online version
        ' equals the local one.
        u.CreateUpdateInfo(Path.Combine(_Server, "info.xml"))
        Dim Fertig As New ManualResetEventSlim
        Dim Verfuegbar As Boolean = True
        Dim Fehler As Exception = Nothing
        ' Either event ends the wait; Verfuegbar starts True so the later assert proves the event
        ' set it False.
        AddHandler u.UpdateCheckSuccessful, Sub(upd, available, param)
                                                Verfuegbar = available
                                                Fertig.Set()
                                            End Sub
        AddHandler u.UpdateCheckFailed, Sub(ex, param)
                                            Fehler = ex
                                            Fertig.Set()
                                        End Sub
        u.CheckForUpdateAsync(Nothing)
        Assert.True(_Kontext.Warten(Fertig))
        Assert.Null(Fehler)
        Assert.False(Verfuegbar)
        Assert.Equal(u.UpdateInfoLocal.AppVersion, u.UpdateInfoOnline.AppVersion)
    End Sub

    <Fact>
    Public Sub Neuere_Version_wird_geladen_und_entpackt()
        Dim u As OnlineUpdater = NeuerUpdater("neu.xml")
        ' Version 999.0.0 is higher than the local version, so an update must be reported.
        File.WriteAllText(Path.Combine(_Server, "neu.xml"), "<UpdateInfo Application=""Test"" UpdaterVersion=""1""><Version Value=""999.0.0""/></UpdateInfo>")
        Dim Fertig As New ManualResetEventSlim
        Dim Verfuegbar As Boolean
        Dim Fehler As Exception = Nothing
        AddHandler u.UpdateCheckSuccessful, Sub(upd, available, param)
                                                Verfuegbar = available
                                                Fertig.Set()
                                            End Sub
        ' UpdateFailed here also ends the install phase: the zip is downloaded and unpacked before
        ' the failure, whose message names Setup.
        AddHandler u.UpdateFailed, Sub(ex, param)
                                       Fehler = ex
                                       Fertig.Set()
                                   End Sub
        u.CheckForUpdateAsync(Nothing)
        Assert.True(_Kontext.Warten(Fertig))
        Assert.True(Verfuegbar)
        Assert.True(u.IsUpdateAvailable)

        ' Fertig is reset so the same event can signal the end of the install phase.
        Fertig.Reset()
        u.InstallUpdateAsync(Nothing)
        Assert.True(_Kontext.Warten(Fertig))
        Assert.True(u.IsUpdateZipDownloaded)
        ' The zip's own Update folder is kept inside cache\Update\, so the file lies at
        ' Update\Update\liesmich.txt.
        Assert.True(File.Exists(Path.Combine(Path.Combine(u.UpdateCachePath, "Update\"), "Update", "liesmich.txt")))
        Assert.Contains("Setup", Fehler.Message)
    End Sub

End Class
