' Shows or hides parts of a circuit drawing and shifts two canvases, based on the fault flags, ZPA
' flag and network type inherited from ESB_Base; Display refreshes all of them.
Imports System.Windows.Controls

Partial Public Class ESB_2
    Inherits ESB_Base

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Each helper sets only its own canvas, so the call order does not change the result.
    ''' </summary>
    Friend Overrides Sub Display()
        Display_ET()
        Display_ZPA()
        Display_FehlerA()
        Display_FehlerB()
        Display_R1PE()
        Display_Label()
    End Sub
    Private Sub Display_Label()
        ' Labels drop 50 units only when fault A is present alone; both faults or neither leave
        ' Top at 0.
        If FehlerA = True And FehlerB = False Then
            Me.Canvas_Labels_XT_R1_R4.SetValue(Canvas.TopProperty, 50.0)
        Else
            Me.Canvas_Labels_XT_R1_R4.SetValue(Canvas.TopProperty, 0.0)
        End If
    End Sub
    Private Sub Display_R1PE()
        ' R1PE is shown only for a TT network.
        If NetzsystemTyp = clsNetzsystem.enumTyp.TT Then
            Me.Canvas_R1PE.Opacity = 1.0
        Else
            Me.Canvas_R1PE.Opacity = 0.0
        End If
    End Sub

    Private Sub Display_FehlerA()
        If FehlerA = True Then
            Me.Canvas_FehlerA.Opacity = 1.0
        Else
            Me.Canvas_FehlerA.Opacity = 0.0
        End If
    End Sub
    Private Sub Display_FehlerB()
        If FehlerB = True Then
            Me.Canvas_FehlerB.Opacity = 1.0
        Else
            Me.Canvas_FehlerB.Opacity = 0.0
        End If
    End Sub
    Private Sub Display_ZPA()
        'Abhängig von "ZPA_vorhanden"
        If ZPA_vorhanden = True Then
            Me.Canvas_ZPA.Opacity = 1.0
            ' When the ZPA canvas is shown, UB_UF moves 125 units right, from 255 to 380.
            Me.Canvas_UB_UF.SetValue(Canvas.LeftProperty, 380.0)
        Else
            Me.Canvas_ZPA.Opacity = 0.0
            Me.Canvas_UB_UF.SetValue(Canvas.LeftProperty, 255.0)
        End If
    End Sub
    Private Sub Display_ET()
        'Abhängig von "Netzsystem"
        If NetzsystemTyp = clsNetzsystem.enumTyp.IT Then
            Me.Canvas_ET.Opacity = 0.0
        Else
            Me.Canvas_ET.Opacity = 1.0
        End If
    End Sub
End Class
