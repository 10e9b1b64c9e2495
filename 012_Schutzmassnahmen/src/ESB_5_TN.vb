''' <summary>
''' Display override shows Canvas_RFa when FehlerA is set and Canvas_RFb otherwise, fully hiding the
''' other.
''' </summary>
Public Class ESB_5_TN : Inherits ESB_Base

    Friend Overrides Sub Display()
        Call Display_Fehler()
    End Sub

    Private Sub Display_Fehler()
        ' Opacity zero hides a canvas but leaves it in the layout, unlike changing Visibility.
        If FehlerA Then
            Canvas_RFa.Opacity = 1.0
            Canvas_RFb.Opacity = 0.0
        Else
            Canvas_RFa.Opacity = 0.0
            Canvas_RFb.Opacity = 1.0
        End If
    End Sub
End Class
