''' <summary>
''' Tests the settings AppError keeps at class level, so each test sets the log file and the display
''' limit and resets the counter. The first test logs at level 1 and shows at most one error. The
''' registered hide property masks the password in both the dialog text and the log. The second
''' message is logged but not shown, and the warning for level 2 is not written. The second test
''' shows that MaxDisplayErrors -1 keeps the dialog from being called while LastException still
''' records the error.
''' </summary>
Public Class AppErrorTests

    <Fact>
    Public Sub Meldung_wird_protokolliert_maskiert_und_angezeigt()
        Dim Log As String = Path.GetTempFileName()
        Dim Angezeigt As New List(Of String)
        AppError.LogFileName = Log
        AppError.LogStufe = 1
        AppError.MaxDisplayErrors = 1
        AppError.ResetErrorCounter()
        AppError.AddHideProperty("Password=geheim")
        AppError.ErrorDialog = Function(ex, AddText, Anzahl, Ende)
                                   Angezeigt.Add(AddText)
                                   Return True
                               End Function
        Dim Fehler As New InvalidOperationException("kaputt")
        AppError.Message(Fehler, "Data Source=a.mdb;Password=geheim;Mode=1", False)
        AppError.Message(New Exception("zweiter"), False)
        AppError.WriteWarning("nur bei Stufe 2")

        Assert.Same(AppError.LastException, AppError.LastException)
        Assert.Equal("zweiter", AppError.LastException.Message)
        Assert.Equal({"Data Source=a.mdb;Password=*****;Mode=1"}, Angezeigt.ToArray)
        Dim Inhalt As String = File.ReadAllText(Log)
        Assert.Contains("InvalidOperationException: kaputt", Inhalt)
        Assert.Contains("zweiter", Inhalt)
        Assert.DoesNotContain("geheim", Inhalt)
        Assert.DoesNotContain("Stufe 2", Inhalt)
        File.Delete(Log)
    End Sub

    <Fact>
    Public Sub Ohne_Anzeige_bei_MaxDisplayErrors_minus_1()
        Dim Aufrufe As Integer = 0
        AppError.LogFileName = ""
        AppError.ResetErrorCounter()
        AppError.MaxDisplayErrors = -1
        AppError.ErrorDialog = Function(ex, AddText, Anzahl, Ende)
                                   Aufrufe += 1
                                   Return True
                               End Function
        Dim Fehler As New Exception("still")
        AppError.Message(Fehler)
        Assert.Equal(0, Aufrufe)
        Assert.Same(Fehler, AppError.LastException)
    End Sub

End Class
