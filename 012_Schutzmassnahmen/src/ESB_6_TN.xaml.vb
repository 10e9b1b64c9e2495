''' <summary>
''' Display shows exactly one of two canvases: with FehlerA set, Canvas_RFa is fully opaque and
''' Canvas_RFb hidden; otherwise the reverse.
''' </summary>
Public Class ESB_6_TN
    Inherits ESB_Base

#Region "Methoden"
    ''' <summary>
    ''' Display
    ''' </summary>
    Friend Overrides Sub Display()
        Display_Fehler()
    End Sub
    Private Sub Display_Fehler()
        If FehlerA Then
            Canvas_RFa.Opacity = 1
            Canvas_RFb.Opacity = 0
        Else
            Canvas_RFa.Opacity = 0
            Canvas_RFb.Opacity = 1
        End If
    End Sub
#End Region
End Class
