''' <summary>
''' Kennzeichnung, die FormularDialog in der Ausbildungsversion über jede Seite legt.
''' </summary>
Public Class AusbildungsVersion

    Public Sub New()
        InitializeComponent()
        tbAusbildungsversion.Text = InstromKernel.Anwendung.Translate("Ausbildungsversion")
    End Sub

End Class
