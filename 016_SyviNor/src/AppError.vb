Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Zentrale Fehlerbehandlung aller Module: schreibt Meldungen in die Logdatei, merkt sich die
''' letzte Ausnahme, zählt die Fehler und zeigt sie über ErrorDialog an, solange die Anzahl
''' MaxDisplayErrors nicht übersteigt. Registrierte Eigenschaften (HideProperty) werden maskiert.
''' </summary>
Public Class AppError

    Public Delegate Function ErrorDialogDelegate(ex As Exception, AddText As String, ErrorCount As Integer, ProgrammEnde As Boolean) As Boolean

    ''' <summary>Anzeige der Fehlermeldung; ohne Dialog wird nur protokolliert.</summary>
    Public Shared Property ErrorDialog As ErrorDialogDelegate
    ''' <summary>Logdatei; leer: es wird nichts geschrieben.</summary>
    Public Shared Property LogFileName As String = ""
    ''' <summary>0: kein Log, 1: Fehler, 2: zusätzlich Warnungen, 3: alles.</summary>
    Public Shared Property LogStufe As Integer = 1
    ''' <summary>Millisekunden, in denen das Schreiben einer gesperrten Logdatei wiederholt wird.</summary>
    Public Shared Property RetryTime As Integer = 0
    ''' <summary>Anzahl der Fehler, die angezeigt werden; -1: keine Anzeige.</summary>
    Public Shared Property MaxDisplayErrors As Integer = 10
    Public Shared Property LastException As Exception

    Private Shared _ErrorCount As Integer = 0
    Private Shared ReadOnly _HideProperties As New List(Of String)

    Public Shared Sub ResetErrorCounter()
        _ErrorCount = 0
    End Sub

    ''' <summary>
    ''' Registriert eine Eigenschaft wie "Password=geheim": in Meldungen wird der Wert nach
    ''' "Password=" bis zum nächsten ';' maskiert.
    ''' </summary>
    Public Shared Sub AddHideProperty(ByVal HideProperty As String)
        Dim Pos As Integer = HideProperty.IndexOf("="c)
        Dim Key As String = If(Pos >= 0, HideProperty.Substring(0, Pos + 1), HideProperty)
        If Key.Length > 0 AndAlso Not _HideProperties.Contains(Key) Then _HideProperties.Add(Key)
    End Sub

    Public Shared Function HidePassword(ByVal Text As String) As String
        If String.IsNullOrEmpty(Text) Then Return Text
        For Each Key As String In _HideProperties
            Text = Regex.Replace(Text, Regex.Escape(Key) & "[^;]*", Key.Replace("$", "$$") & "*****", RegexOptions.IgnoreCase)
        Next
        Return Text
    End Function

    Public Shared Sub Message(ByVal ex As Exception)
        Message(ex, "", 0, False)
    End Sub

    Public Shared Sub Message(ByVal ex As Exception, ByVal ProgrammEnde As Boolean)
        Message(ex, "", 0, ProgrammEnde)
    End Sub

    Public Shared Sub Message(ByVal ex As Exception, ByVal AddText As String, Optional ByVal ProgrammEnde As Boolean = False)
        Message(ex, AddText, 0, ProgrammEnde)
    End Sub

    ''' <summary>
    ''' Protokolliert die Ausnahme (mit Fehlernummer, wenn ungleich 0), zeigt sie an, solange die
    ''' Fehleranzahl MaxDisplayErrors nicht übersteigt, und beendet bei ProgrammEnde das Programm.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As Exception, ByVal AddText As String, ByVal ErrorNumber As Integer, ByVal ProgrammEnde As Boolean)
        LastException = ex
        _ErrorCount += 1
        Dim Text As String = ex.GetType.FullName & If(ErrorNumber <> 0, " (" & ErrorNumber & ")", "") & ": " & ex.Message
        If Not String.IsNullOrEmpty(AddText) Then Text &= vbCrLf & AddText
        WriteLog(Text & vbCrLf & ex.StackTrace, TraceEventType.Error, False)
        If ErrorDialog IsNot Nothing AndAlso MaxDisplayErrors >= 0 AndAlso _ErrorCount <= MaxDisplayErrors Then
            ErrorDialog.Invoke(ex, HidePassword(AddText), _ErrorCount, ProgrammEnde)
        End If
        If ProgrammEnde Then Environment.Exit(-1)
    End Sub

    Public Shared Sub WriteWarning(ByVal Text As String)
        WriteLog(Text, TraceEventType.Warning, False)
    End Sub

    ''' <summary>
    ''' Schreibt eine Zeile in die Logdatei, wenn LogStufe die Art einschließt. Eine gesperrte
    ''' Datei wird bis RetryTime Millisekunden erneut versucht.
    ''' </summary>
    Public Shared Sub WriteLog(ByVal Text As String, ByVal EventType As TraceEventType, ByVal ProgrammEnde As Boolean)
        Dim Stufe As Integer = If(EventType <= TraceEventType.Error, 1, If(EventType = TraceEventType.Warning, 2, 3))
        If Stufe <= LogStufe AndAlso Not String.IsNullOrEmpty(LogFileName) Then
            Dim Zeile As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & EventType.ToString & vbTab & HidePassword(Text) & vbCrLf
            Dim Start As Date = Now
            Do
                Try
                    File.AppendAllText(LogFileName, Zeile)
                    Exit Do
                Catch ex As IOException
                    If (Now - Start).TotalMilliseconds >= RetryTime Then Exit Do
                    Threading.Thread.Sleep(50)
                Catch ex As Exception
                    Exit Do
                End Try
            Loop
        End If
        If ProgrammEnde Then Environment.Exit(-1)
    End Sub

End Class
