' Downloads one file at a time from a URI to a local path on a BackgroundWorker thread. It reports
' progress, success, cancellation or failure through delegate properties that the caller assigns.
' StartAsync stores the target path and passes the URI to the worker, whose DoWork handler reads
' the response in 4 KB chunks, writes them to the file and posts DownloadState snapshots through
' ReportProgress. ProgressChanged and RunWorkerCompleted forward those snapshots and the final
' outcome to the delegates. A partial file is deleted when the transfer fails or is cancelled.
Imports System.IO
Imports System.Net
Imports System.ComponentModel

Public Class FileDownloader

    ''' <summary>
    ''' The callbacks are plain delegates held in properties rather than events, so each has at most
    ''' one target, and any callback left unset is skipped.
    ''' </summary>
    Public Delegate Sub DownloadProgressDelegate(ByVal percentDone As Integer, ByVal state As DownloadState)
    Public Delegate Sub DownloadSuccessDelegate(ByVal finalState As DownloadState)
    Public Delegate Sub DownloadCancelledDelegate()
    Public Delegate Sub DownloadErrorDelegate(ByVal e As Exception)

    ''' <summary>
    ''' Immutable snapshot of a transfer, built anew for every progress report and for the final
    ''' result.
    ''' </summary>
    Public Class DownloadState

        Private _uriSource As Uri
        Private _sizeTotal As Long
        Private _sizeDone As Long
        Private _speed As Double

        Public ReadOnly Property UriSource As Uri
            Get
                Return _uriSource
            End Get
        End Property

        Public ReadOnly Property SizeTotal As Long
            Get
                Return _sizeTotal
            End Get
        End Property

        Public ReadOnly Property SizeDone As Long
            Get
                Return _sizeDone
            End Get
        End Property

        Public ReadOnly Property Speed As Double
            Get
                Return _speed
            End Get
        End Property

        Sub New(ByVal uriSource As Uri, ByVal sizeTotal As Long, ByVal sizeDone As Long, ByVal speed As Double)
            _uriSource = uriSource
            _sizeTotal = sizeTotal
            _sizeDone = sizeDone
            _speed = speed
        End Sub

    End Class

    Dim WithEvents _worker As BackgroundWorker

    ''' <summary>
    ''' Set in StartAsync before the worker starts, then read on the worker thread.
    ''' </summary>
    Dim _pathTarget As String

    Public Property DownloadProgress As DownloadProgressDelegate
    Public Property DownloadSuccess As DownloadSuccessDelegate
    Public Property DownloadCancelled As DownloadCancelledDelegate
    Public Property DownloadError As DownloadErrorDelegate

    Public ReadOnly Property IsDownloading As Boolean
        Get
            Return _worker.IsBusy
        End Get
    End Property


    Sub New()

        ' Worker konfigurieren
        _worker = New BackgroundWorker
        _worker.WorkerReportsProgress = True
        _worker.WorkerSupportsCancellation = True

    End Sub

    ''' <summary>
    ''' Startet das Herunterladen einer Datei
    ''' </summary>

    Public Sub StartAsync(ByVal uriSource As Uri, ByVal pathTarget As String)

        ' Only one download per instance; calling this while the worker is busy throws.
        If IsDownloading Then
            Throw New Exception("Es wird bereits eine Datei heruntergeladen")
        End If

        _pathTarget = pathTarget
        _worker.RunWorkerAsync(uriSource)

    End Sub

    ''' <summary>
    ''' Bricht den Download ab
    ''' </summary>

    Public Sub CancelAsync()

        If Not IsDownloading Then
            Throw New Exception("Es wird nichts heruntergeladen")
        End If

        ' This only requests cancellation; the loop checks it at the start of the next chunk, so
        ' one more chunk may still be written.
        _worker.CancelAsync()

    End Sub

    Private Sub _worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _worker.DoWork

        Dim uriSource As Uri = e.Argument
        Dim webResp As WebResponse

        ' WebResponse ermitteln
        Try
            ' A failure is rethrown with the same message and the original as inner exception, and
            ' RunWorkerCompleted receives it as the error.
            webResp = WebRequest.Create(uriSource).GetResponse
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

        ' ContentLength is -1 when the server sends no length, which keeps every percentage below
        ' at 0.
        Dim sizeTotal As Long = webResp.ContentLength
        Dim sizeDone As Long = 0

        ' Einstieg melden
        _worker.ReportProgress(0, New DownloadState(uriSource, sizeTotal, sizeDone, 0.0))

        ' FileStream zum Schreiben
        Dim fsTarget As FileStream = Nothing
        Dim speed As Double = 0
        Try
        fsTarget = New FileStream(_pathTarget, FileMode.Create)

        ' Stopwatch zur Geschwindigkeitsberechnung
        Dim stopWatch As New Stopwatch

        ' Werte zur Geschwindigkeitsberechnung
        Dim speedValues As Integer = 5
        Dim indexList As Integer = 0
        Dim sizeDoneInterval As Integer = 0

        Do
            ' Auf Abbruch prüfen
            If _worker.CancellationPending Then Exit Do

            ' Timer starten für Geschwindigkeitsberechnung
            stopWatch.Start()

            ' Abschnitt abrufen
            Const sizeStep As Integer = 4 * 1024 - 1
            ' An upper bound of 4095 gives a 4096-byte buffer, which matches the count passed to
            ' Read.
            Dim bytesChunk(sizeStep) As Byte
            Dim sizeChunk As Integer = webResp.GetResponseStream.Read(bytesChunk, 0, sizeStep + 1)

            ' Verarbeitete Menge aufrechnen
            sizeDone += sizeChunk
            sizeDoneInterval += sizeChunk

            ' For example, 2048 of 8192 bytes gives 204800 / 8192 = 25. Progress is reported
            ' before the end check, so the last report carries the full size.
            Dim percentage As Integer = If(sizeTotal > 0, CInt((sizeDone * 100) / sizeTotal), 0)

            ' Fortschritt melden
            _worker.ReportProgress(percentage, New DownloadState(uriSource, sizeTotal, sizeDone, speed))

            ' Ist die Datei komplett?
            If sizeChunk = 0 Then Exit Do

            ' In FileStream schreiben
            fsTarget.Write(bytesChunk, 0, sizeChunk)

            ' The stopwatch is started on each pass and stopped here, so until reset it adds up
            ' only read-and-write time across chunks.
            stopWatch.Stop()

            ' Werte sammeln
            indexList += 1

            ' Nach jeweils speedValues Messungen eine Geschwindigkeitsbestimmung durchführen
            If indexList >= speedValues Then

                ' Geschwindigkeit aufrechnen
                If stopWatch.ElapsedMilliseconds > 0 Then

                    ' For example, 20480 bytes over 500 ms gives 40960 bytes per second. If no
                    ' millisecond has elapsed, the counters are kept and the check repeats on the
                    ' next chunk.
                    Dim seconds As Double = stopWatch.ElapsedMilliseconds / 1000
                    speed = sizeDoneInterval / seconds

                    ' Messwerte zurücksetzen
                    stopWatch.Reset()
                    sizeDoneInterval = 0
                    indexList = 0

                End If

            End If

        Loop
        Catch
            ' Ressourcen freigeben und unvollständige Datei entfernen
            webResp.Close()
            ' On any failure, release the response and the partial file, then rethrow so the
            ' worker completes with the error.
            If fsTarget IsNot Nothing Then
                fsTarget.Close()
                File.Delete(_pathTarget)
            End If
            Throw
        End Try

        ' Ressourcen freigeben
        webResp.GetResponseStream.Close()
        fsTarget.Close()

        ' Sonderfall: Abbruch
        If _worker.CancellationPending Then
            ' On cancellation, a zero progress report is sent and the file is removed before
            ' RunWorkerCompleted sees Cancelled.
            _worker.ReportProgress(0, New DownloadState(uriSource, sizeTotal, 0, 0))
            File.Delete(_pathTarget)
            e.Cancel = True
        End If

        e.Result = New DownloadState(uriSource, sizeTotal, sizeDone, speed)

    End Sub

    ''' <summary>
    ''' Runs after DoWork ends. An error takes precedence over cancellation, and Result is read only
    ''' on success.
    ''' </summary>
    Private Sub _worker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _worker.RunWorkerCompleted

        If e.Error IsNot Nothing Then
            If DownloadError IsNot Nothing Then
                DownloadError.Invoke(e.Error)
            End If
        ElseIf e.Cancelled Then
            If DownloadCancelled IsNot Nothing Then
                DownloadCancelled.Invoke()
            End If
        Else
            If DownloadSuccess IsNot Nothing Then
                DownloadSuccess.Invoke(e.Result)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Forwards each ReportProgress call from DoWork, passing its DownloadState as the state
    ''' argument.
    ''' </summary>
    Private Sub _worker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles _worker.ProgressChanged

        If DownloadProgress IsNot Nothing Then
            DownloadProgress.Invoke(e.ProgressPercentage, e.UserState)
        End If

    End Sub

End Class
