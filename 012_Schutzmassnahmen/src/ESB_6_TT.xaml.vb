''' <summary>
''' Display picks one of two canvases by FehlerA: true makes Canvas_RFa opaque and hides Canvas_RFb,
''' false does the opposite, so both are never visible.
''' </summary>
Public Class ESB_6_TT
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
