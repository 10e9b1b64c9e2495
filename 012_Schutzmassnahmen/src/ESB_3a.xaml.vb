' Shows or hides parts of a diagram by setting canvas opacity, based on the inherited network
' system type and the inherited ZPA flag. Display runs four independent toggles, and only the ZPA
' step also moves another canvas.
Option Strict On
Imports System.Windows.Controls

Partial Public Class ESB_3a
    Inherits ESB_Base

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Overrides Sub Display()
        Display_R1PE()
        Display_ZPA()
        Display_EI_Strompfeil()
        Display_PE_Strompfeil()

    End Sub

    Private Sub Display_ZPA()

        If ZPA_vorhanden = True Then
            Canvas_ZPA.Opacity = 1.0
            ' With ZPA shown, the UB/UF canvas moves its left offset from 300 to 425.
            Canvas_UB_UF.SetValue(Canvas.LeftProperty, 425.0)
        Else
            Canvas_ZPA.Opacity = 0.0
            Canvas_UB_UF.SetValue(Canvas.LeftProperty, 300.0)
        End If
    End Sub

    Private Sub Display_R1PE()
        ' Only TN shows the R1PE canvas; every other type hides it.
        If NetzsystemTyp = clsNetzsystem.enumTyp.TN Then
            Me.Canvas_R1PE.Opacity = 1.0
        Else
            Me.Canvas_R1PE.Opacity = 0.0
        End If
    End Sub
    Private Sub Display_EI_Strompfeil()
        If NetzsystemTyp = clsNetzsystem.enumTyp.TN Then
            Me.Canvas_ET_EI_Strompfeile.Opacity = 1.0
        Else
            Me.Canvas_ET_EI_Strompfeile.Opacity = 0.0
        End If
    End Sub

    Private Sub Display_PE_Strompfeil()
        ' Exactly one PE current arrow is visible: 4IPE for TN, IsPE for any other type.
        If NetzsystemTyp = clsNetzsystem.enumTyp.TN Then
            Me.Canvas_4IPE_Strompfeil.Opacity = 1.0
            Me.Canvas_IsPE_Strompfeil.Opacity = 0.0
        Else
            Me.Canvas_IsPE_Strompfeil.Opacity = 1.0
            Me.Canvas_4IPE_Strompfeil.Opacity = 0.0
        End If
    End Sub


End Class
