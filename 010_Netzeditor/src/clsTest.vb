' Writes a plain-text trace of element and label drawing calls to a timestamped file in the
' application's working path. Open must run first: it sets the shared file name and creates or
' empties the file. Each later method opens the file in append mode, writes one formatted line and
' closes it, so lines appear in call order and nothing stays open between calls. Exceptions go to
' AppError.Message, and the method returns False instead of throwing.
Imports System.IO
Imports InstromKernel.Anwendung
Imports System.Windows.Media

Public Class clsTest

    ''' <summary>
    ''' Shared by all methods and set only by Open. Until then it is Nothing, and every write ends
    ''' in its catch and returns False.
    ''' </summary>
    Private Shared DateiName As String
    Public Shared Function Open() As Boolean
        Try
            ' The name holds a two-digit year, month, day, hour, minute and second. A second Open
            ' within the same second therefore gets the same name.
            DateiName = Path.Combine(InstromKernel.Anwendung.Arbeitspfad, "NetzTest_" & Format(Now, "yyMMdd_hhmmss") & ".txt")
            ' Append False creates the file or truncates an existing one, so the trace starts
            ' empty.
            Using SW As New StreamWriter(DateiName, False)
                SW.Close()
            End Using
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Public Shared Function ZeichneElement(ByVal Objekt As clsObjekt, _
                                        ByVal X As Integer, ByVal Y As Integer, _
                                          Optional ByVal ZusatzInfo As String = "") As Boolean
        Try
            Using SW As New StreamWriter(DateiName, True)
                If String.IsNullOrEmpty(Trim(Objekt.Param_Name)) Then
                    clsETNetz.ClassIDName(Objekt.ClassID)
                End If
                ' The numbers pass through clsTools.PadL with widths 5, 3, 5 and 5. ZusatzInfo is
                ' appended after one space only when it is not empty.
                SW.WriteLine("Id =" & clsTools.PadL(Objekt.ID, 5, " "c) & _
                             "  Typ =" & clsTools.PadL(Objekt.ClassID, 3, " "c) & _
                             "  x =" & clsTools.PadL(X, 5, " "c) & _
                             "  y =" & clsTools.PadL(Y, 5, " "c) & _
                             " " & Objekt.Param_Name &
                             If(String.IsNullOrEmpty(ZusatzInfo), "", " " & ZusatzInfo) _
                             )
                SW.Close()
            End Using
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Public Shared Function TextAnzeige(ByVal X As Integer, ByVal Y As Integer, _
                                       ByVal dx As Integer, ByVal dy As Integer, _
                                       ByVal Label As String, ByVal Schriftfarbe As Color) As Boolean
        Try
            Using SW As New StreamWriter(DateiName, True)
                SW.WriteLine("(x,y,dx,dy) = (" & clsTools.PadL(X, 5, " "c) & ", " & clsTools.PadL(Y, 5, " "c) & _
                             ", " & clsTools.PadL(dx, 5, " "c) & ", " & clsTools.PadL(dy, 5, " "c) & ") CENTER: " & _
                               Label & " " & Schriftfarbe.ToString _
                             )
                SW.Close()
            End Using
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the same line as TextAnzeige except for the tag. ")   LEFT: " is ten characters, the
    ''' same as ") CENTER: ", so the label starts at the same column in both kinds of line.
    ''' </summary>
    Public Shared Function TextAnzeige2(ByVal X As Integer, ByVal Y As Integer, _
                                       ByVal dx As Integer, ByVal dy As Integer, _
                                       ByVal Label As String, ByVal Schriftfarbe As Color) As Boolean
        Try
            Using SW As New StreamWriter(DateiName, True)
                SW.WriteLine("(x,y,dx,dy) = (" & clsTools.PadL(X, 5, " "c) & ", " & clsTools.PadL(Y, 5, " "c) & _
                             ", " & clsTools.PadL(dx, 5, " "c) & ", " & clsTools.PadL(dy, 5, " "c) & ")   LEFT: " & _
                               Label & " " & Schriftfarbe.ToString _
                             )
                SW.Close()
            End Using
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function


End Class
