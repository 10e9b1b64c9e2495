''' <summary>
''' Plain symbol with no bound value and no display links.
''' </summary>
Public Class PE_ET
    Public Sub New()

        ' Dieser Aufruf ist fr den Designer erforderlich.
        InitializeComponent()

        ' Fgen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

End Class
