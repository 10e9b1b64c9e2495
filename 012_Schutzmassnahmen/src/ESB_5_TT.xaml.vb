' Shows one of two canvases depending on the shared ESB_Base.FehlerA flag whenever Display runs.
Imports KFI
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

Partial Public Class ESB_5_TT
  Inherits ESB_Base

  Public Sub New()
    Me.InitializeComponent()
  End Sub

  Friend Overrides Sub Display()
    Call Display_Fehler()
  End Sub

  Private Sub Display_Fehler()
    ' Opacity only hides the other canvas, so both stay in the layout.
    If ESB_Base.FehlerA = True Then
      Me.Canvas_RFa.Opacity = 1
      Me.Canvas_RFb.Opacity = 0
    Else
      Me.Canvas_RFa.Opacity = 0
      Me.Canvas_RFb.Opacity = 1
    End If
  End Sub

End Class
