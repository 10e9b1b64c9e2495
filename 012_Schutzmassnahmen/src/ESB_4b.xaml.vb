''' <summary>
''' Switches parts of a drawing on or off through their opacity according to ESB_Base.NetzsystemTyp;
''' Display runs three helpers that each read that value anew, so calling Display again after it
''' changes refreshes every canvas.
''' </summary>
Public Class ESB_4b

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Friend Overrides Sub Display()

        Display_R1PE()
        Display_EI_Strompfeil()
        Display_PE_Strompfeil()

    End Sub

    Private Sub Display_R1PE()

        If ESB_Base.NetzsystemTyp = clsNetzsystem.enumTyp.TN Then
            Canvas_R1PE.Opacity = 1
        Else
            Canvas_R1PE.Opacity = 0
        End If

    End Sub
    Private Sub Display_EI_Strompfeil()

        If ESB_Base.NetzsystemTyp = clsNetzsystem.enumTyp.TN Then
            Canvas_ET_EI_Strompfeile.Opacity = 1
        Else
            Canvas_ET_EI_Strompfeile.Opacity = 0
        End If

    End Sub
    Private Sub Display_PE_Strompfeil()

        ' Exactly one of the two arrow canvases is visible: Canvas_4IPE_Strompfeil for TN,
        ' Canvas_IsPE_Strompfeil for any other type.
        If ESB_Base.NetzsystemTyp = clsNetzsystem.enumTyp.TN Then
            Canvas_4IPE_Strompfeil.Opacity = 1
            Canvas_IsPE_Strompfeil.Opacity = 0
        Else
            Canvas_IsPE_Strompfeil.Opacity = 1
            Canvas_4IPE_Strompfeil.Opacity = 0
        End If

    End Sub

End Class
