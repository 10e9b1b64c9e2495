''' <summary>
''' Overrides Display so that FehlerA decides which of two canvases is shown.
''' </summary>
Class ESB_7_TN
    Inherits ESB_Base
    Friend Overrides Sub Display()
        Display_Fehler()
    End Sub
    Private Sub Display_Fehler()
        ' Exactly one canvas is visible: Canvas_RFa when FehlerA is true, Canvas_RFb otherwise.
        If FehlerA Then
            Canvas_RFa.Opacity = 1
            Canvas_RFb.Opacity = 0
        Else
            Canvas_RFa.Opacity = 0
            Canvas_RFb.Opacity = 1
        End If
    End Sub
End Class
