' Shows or hides the ZPA drawing and shifts Canvas_UB_UF right to 220 when ZPA_vorhanden is set,
' else left to 95.
Imports System.Windows.Controls

Partial Public Class ESB_3_IT
    Inherits ESB_Base
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Overrides"
    Friend Overrides Sub Display()
        Display_ZPA()
    End Sub
#End Region
#Region "Private Methods"
    Private Sub Display_ZPA()
        If ZPA_vorhanden Then
            Canvas_ZPA.Opacity = 1
            Canvas_UB_UF.SetValue(Canvas.LeftProperty, 220.0)
        Else
            ' Opacity 0 only makes the canvas invisible; it stays in the canvas layout.
            Canvas_ZPA.Opacity = 0
            Canvas_UB_UF.SetValue(Canvas.LeftProperty, 95.0)
        End If
    End Sub
#End Region
End Class
