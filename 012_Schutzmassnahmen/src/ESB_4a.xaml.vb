Imports KFI

Public Class ESB_4a
    Inherits ESB_Base

    ''' <summary>
    ''' Each step reads only NetzsystemTyp, so the order is free; any type other than TN hides
    ''' R1PE and the EI/ET arrows.
    ''' </summary>
    Friend Overrides Sub Display()
        Display_R1PE()
        Display_EI_Strompfeil()
        Display_PE_Strompfeil()
    End Sub

    Private Sub Display_R1PE()
        If NetzsystemTyp = clsNetzsystem.enumTyp.TN Then
            Canvas_R1PE.Opacity = 1
        Else
            ' Opacity 0 hides the canvas but leaves it hit-testable.
            Canvas_R1PE.Opacity = 0
        End If
    End Sub

    Private Sub Display_EI_Strompfeil()
        If NetzsystemTyp = clsNetzsystem.enumTyp.TN Then
            Canvas_ET_EI_Strompfeile.Opacity = 1
        Else
            Canvas_ET_EI_Strompfeile.Opacity = 0
        End If
    End Sub

    Private Sub Display_PE_Strompfeil()
        ' Exactly one of the two PE current arrows is visible at a time.
        If NetzsystemTyp = clsNetzsystem.enumTyp.TN Then
            Canvas_4IPE_Strompfeil.Opacity = 1
            Canvas_IsPE_Strompfeil.Opacity = 0
        Else
            Canvas_IsPE_Strompfeil.Opacity = 1
            Canvas_4IPE_Strompfeil.Opacity = 0
        End If
    End Sub
End Class
