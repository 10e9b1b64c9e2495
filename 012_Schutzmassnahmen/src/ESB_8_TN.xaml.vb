Imports KFI


Partial Public Class ESB_8_TN
    Inherits ESB_Base

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    Friend Overrides Sub Display()
        Display_Fehler()
    End Sub

    Private Sub Display_Fehler()

        ' The shared FehlerA flag picks the fault path, and exactly one of the two canvases is
        ' shown.
        If ESB_Base.FehlerA Then

            Canvas_RFa.Opacity = 1
            Canvas_RFb.Opacity = 0

        Else

            Canvas_RFa.Opacity = 0
            Canvas_RFb.Opacity = 1

        End If

    End Sub

End Class
