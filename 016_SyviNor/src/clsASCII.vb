' Wraps one file opened either for line-by-line reading or for raw byte writing, kept in the
' public fields. Open picks the mode, ReadLine and WriteAsByte use the matching field, Close
' releases both, and failures go to AppError.Message and return False.
Imports System.IO

Public Class clsASCII
    Public rw As BinaryWriter
    Public sr As StreamReader

    Public Function Open(ByVal filename As String, ByVal Modus As String) As Boolean
        Dim ret As Boolean = True
        Try
            ' Only exactly "R" reads; any other mode, "r" included, creates the file or truncates
            ' an existing one.
            If Modus = "R" Then
                If File.Exists(filename) Then
                    Me.sr = New StreamReader(filename, Text.Encoding.GetEncoding(1255))
                Else
                    Throw New Exception("Datei " & filename & " wurde nicht gefunden.")
                End If
            Else
                Dim fs As New FileStream(filename, FileMode.Create)
                Me.rw = New BinaryWriter(fs, Text.Encoding.GetEncoding(1255))
            End If
        Catch ex As Exception
            Call AppError.Message(ex, filename)
            ret = False
        End Try
        Return ret
    End Function

    Public Function ReadLine(ByRef Value As String) As Boolean
        Dim ret As Boolean = True
        Try
            ' At end of file Value becomes Nothing while the method still returns True, so callers
            ' must test Value.
            Value = sr.ReadLine
        Catch ex As Exception
            Call AppError.Message(ex, False)
            ret = False
        End Try
        Return ret
    End Function

    Public Function Close() As Boolean
        Dim ret As Boolean = True
        Try
            If Not rw Is Nothing Then
                rw.Close()
                rw = Nothing
            End If
            If Not sr Is Nothing Then
                sr.Close()
                sr = Nothing
            End If
        Catch ex As Exception
            Call AppError.Message(ex)
            ret = False
        End Try
        Return ret
    End Function

    Public Sub WriteAsByte(ByVal Value As String)
        ' The bytes are UTF-8 whatever encoding the writer was given, since a byte array is
        ' written unchanged.
        rw.Write(Text.Encoding.UTF8.GetBytes(Value))
    End Sub
End Class
