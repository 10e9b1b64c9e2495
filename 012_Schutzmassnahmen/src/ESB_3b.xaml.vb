' Shows or hides parts of a circuit diagram by setting opacity from the inherited network type and
' ZPA flag. Display overrides the base method and runs four independent steps, so their order does
' not matter.
Imports System.Windows.Controls

Public Class ESB_3b
    Inherits ESB_Base

#Region "Display"
    Friend Overrides Sub Display()
        Display_R1PE()
        Display_ZPA()
        Display_EI_Strompfeil()
        Display_PE_Strompfeil()
    End Sub

    Private Sub Display_ZPA()
        If ZPA_vorhanden Then
            Canvas_ZPA.Opacity = 1
            ' With ZPA visible, the UB_UF group moves from 300 to 425, to the right of it.
            Canvas_UB_UF.SetValue(Canvas.LeftProperty, 425.0)
        Else
            Canvas_ZPA.Opacity = 0
            Canvas_UB_UF.SetValue(Canvas.LeftProperty, 300.0)
        End If
    End Sub

    Private Sub Display_R1PE()
        If NetzsystemTyp = clsNetzsystem.enumTyp.TT Then
            Canvas_R1PE.Opacity = 1
        Else
            Canvas_R1PE.Opacity = 0
        End If
    End Sub

    Private Sub Display_EI_Strompfeil()
        If NetzsystemTyp = clsNetzsystem.enumTyp.TT Then
            Canvas_ET_EI_Strompfeile.Opacity = 1
        Else
            Canvas_ET_EI_Strompfeile.Opacity = 0
        End If
    End Sub

    ''' <summary>
    ''' Exactly one of the two PE arrows is opaque: 4IPE for TT, IsPE for any other type.
    ''' </summary>
    Private Sub Display_PE_Strompfeil()
        If NetzsystemTyp = clsNetzsystem.enumTyp.TT Then
            Canvas_4IPE_Strompfeil.Opacity = 1
            Canvas_IsPE_Strompfeil.Opacity = 0
        Else
            Canvas_IsPE_Strompfeil.Opacity = 1
            Canvas_4IPE_Strompfeil.Opacity = 0
        End If
    End Sub
#End Region

End Class
