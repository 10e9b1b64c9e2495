' Handles application-wide events. At startup it shows dlgInfo without waiting for it, and at exit
' it deletes temporary files. Any exception not handled on the UI thread is reported through
' AppError.Message, shown in a dlgMeldung dialog, and marked as handled.
Imports InstromKernel
Imports SyviNor


Class Application

    ''' <summary>
    ''' Creates a new AssemblyInfo for the executing assembly on each access. DebuggerHidden keeps
    ''' the debugger from stepping into this getter.
    ''' </summary>
    <DebuggerHidden()>
    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

    Private Sub Application_Exit(ByVal sender As Object, ByVal e As System.Windows.ExitEventArgs) Handles Me.Exit

        Anwendung.DeleteAllTempFiles()

    End Sub

    Private Sub Application_Startup(ByVal sender As System.Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup

        Dim info As New dlgInfo(True)
        info.Show()

    End Sub

    Private Sub Application_DispatcherUnhandledException(ByVal sender As System.Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException

        Call AppError.Message(e.Exception, False)

        ' Only the message of the direct inner exception is shown as details. Deeper exceptions in
        ' the chain are not shown, and the text stays empty if there is no inner exception.
        Dim Details As String = ""
        If e.Exception.InnerException IsNot Nothing Then Details = e.Exception.InnerException.Message

        Dim Meldung As New dlgMeldung(dlgMeldung.enmMeldungsdialog.Fehler, "Exception", e.Exception.Message, Details, System.Windows.MessageBoxButton.OK)
        Meldung.ShowDialog()
        ' Marked handled, so the program goes on after the message, as ProgrammEnde False asks.
        e.Handled = True

    End Sub

End Class
