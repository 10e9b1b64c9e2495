' Redraws a circuit diagram from the state values FehlerA, FehlerB, NetzsystemTyp,
' VerbrauchertypA/B and ZPA_vorhanden. Display calls one routine per diagram part. Each routine
' either switches Opacity between alternative drawings of that part, or recolours the part's
' canvas black (active) or gray (passive). Recolouring goes through SetCanvasColor, which walks
' the canvas's visual tree and paints every shape it reaches.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports KFI

Public Class ESB_1
    Inherits ESB_Base

    ''' <summary>
    ''' The two brushes shared by every routine: black marks a part as active, gray as passive.
    ''' </summary>
    Dim Brush_aktiv As Brush = New SolidColorBrush(Colors.Black)
    Dim Brush_passiv As Brush = New SolidColorBrush(Colors.Gray)

    ''' <summary>
    ''' Every routine writes both the active and the passive case, so each call fully overwrites the
    ''' look left by the previous state. Display can therefore be called again after any state
    ''' change.
    ''' </summary>
    Friend Overrides Sub Display()
        Display_EI()

        Display_ET()

        Display_ST()

        Display_ZPA()

        Display_7bPE()

        Display_FehlerA()

        Display_FehlerB()

        Display_VerbraucherA()

        Display_VerbraucherB()

        Display_R4PE()

        Display_R1PE()

        'Stromschienen
        Display_Stromschiene_FehlerA()

        Display_Stromschiene_FehlerB()

        Display_Stromschiene_N()

    End Sub

    Private Sub Display_Stromschiene_N()

        ' Or on two Booleans evaluates both sides but gives the same result as OrElse. The neutral
        ' rail is active when either fault is set.
        If (FehlerA Or FehlerB) Then
            SetCanvasColor(Canvas_Stromschiene_N, Brush_aktiv)
        Else
            SetCanvasColor(Canvas_Stromschiene_N, Brush_passiv)
        End If

    End Sub

    Private Sub Display_Stromschiene_FehlerA()

        If (FehlerA) Then
            SetCanvasColor(Canvas_Stromschiene_FehlerA, Brush_aktiv)
        Else
            SetCanvasColor(Canvas_Stromschiene_FehlerA, Brush_passiv)
        End If

    End Sub

    Private Sub Display_Stromschiene_FehlerB()

        If (FehlerB) Then
            SetCanvasColor(Canvas_Stromschiene_FehlerB, Brush_aktiv)
        Else
            SetCanvasColor(Canvas_Stromschiene_FehlerB, Brush_passiv)
        End If

    End Sub

    Private Sub Display_R1PE()

        ' Active only when a fault exists and the network is TN. For example, FehlerA set with a
        ' TT network leaves R1PE gray.
        If ((FehlerA Or FehlerB) AndAlso NetzsystemTyp = clsNetzsystem.enumTyp.TN) Then
            SetCanvasColor(Canvas_R1PE, Brush_aktiv)
        Else
            SetCanvasColor(Canvas_R1PE, Brush_passiv)
        End If

    End Sub

    Private Sub Display_R4PE()

        If (FehlerA Or FehlerB) Then
            SetCanvasColor(Canvas_R4PE, Brush_aktiv)
        Else
            SetCanvasColor(Canvas_R4PE, Brush_passiv)
        End If

    End Sub

    Private Sub Display_7bPE()

        ' Reacts to fault B alone; fault A never activates this path.
        If (FehlerB) Then
            SetCanvasColor(Canvas_7bPE, Brush_aktiv)
        Else
            SetCanvasColor(Canvas_7bPE, Brush_passiv)
        End If

    End Sub

    Private Sub Display_VerbraucherA()

        ' Any type other than einphasig falls to the three-phase drawing. Only the visible
        ' variant's fault canvas is recoloured, so the hidden variant keeps whatever colour it had
        ' before.
        If (VerbrauchertypA = clsVerbraucherBase.enumVerbraucherTyp.einphasig) Then

            Canvas_VerbraucherA_einphasig.Opacity = 1
            Canvas_VerbraucherA_dreiphasig.Opacity = 0

            If (FehlerA) Then
                SetCanvasColor(Canvas_VerbraucherA_einphasig_fehler, Brush_aktiv)
            Else
                SetCanvasColor(Canvas_VerbraucherA_einphasig_fehler, Brush_passiv)
            End If
        Else
            Canvas_VerbraucherA_einphasig.Opacity = 0
            Canvas_VerbraucherA_dreiphasig.Opacity = 1


            If (FehlerA) Then
                SetCanvasColor(Canvas_VerbraucherA_dreiphasig_fehler, Brush_aktiv)
            Else
                SetCanvasColor(Canvas_VerbraucherA_dreiphasig_fehler, Brush_passiv)
            End If

        End If

    End Sub

    Private Sub Display_VerbraucherB()

        ' Mirrors Display_VerbraucherA for consumer B, keyed on FehlerB instead of FehlerA.
        If (VerbrauchertypB = clsVerbraucherBase.enumVerbraucherTyp.einphasig) Then

            Canvas_VerbraucherB_einphasig.Opacity = 1
            Canvas_VerbraucherB_dreiphasig.Opacity = 0

            If (FehlerB) Then
                SetCanvasColor(Canvas_VerbraucherB_einphasig_fehler, Brush_aktiv)
            Else
                SetCanvasColor(Canvas_VerbraucherB_einphasig_fehler, Brush_passiv)
            End If
        Else
            Canvas_VerbraucherB_einphasig.Opacity = 0
            Canvas_VerbraucherB_dreiphasig.Opacity = 1

            If (FehlerB) Then
                SetCanvasColor(Canvas_VerbraucherB_dreiphasig_fehler, Brush_aktiv)
            Else
                SetCanvasColor(Canvas_VerbraucherB_dreiphasig_fehler, Brush_passiv)
            End If


        End If

    End Sub

    ''' <summary>
    ''' Fault markers are shown or hidden through Opacity only, never recoloured.
    ''' </summary>
    Private Sub Display_FehlerA()

        If (FehlerA) Then
            Canvas_FehlerA.Opacity = 1
        Else
            Canvas_FehlerA.Opacity = 0
        End If

    End Sub

    Private Sub Display_FehlerB()

        If (FehlerB) Then
            Canvas_FehlerB.Opacity = 1
        Else
            Canvas_FehlerB.Opacity = 0
        End If

    End Sub

    Private Sub Display_ZPA()

        ' When no ZPA is present, the canvas is only hidden and its colour is left unchanged.
        If (ZPA_vorhanden) Then
            Canvas_ZPA.Opacity = 1

            If (FehlerA OrElse FehlerB) Then
                SetCanvasColor(Canvas_ZPA, Brush_aktiv)
            Else
                SetCanvasColor(Canvas_ZPA, Brush_passiv)
            End If
        Else
            Canvas_ZPA.Opacity = 0
        End If

    End Sub

    Private Sub Display_ST()

        If (FehlerA OrElse FehlerB) Then
            SetCanvasColor(Canvas_ST, Brush_aktiv)
        Else
            SetCanvasColor(Canvas_ST, Brush_passiv)
        End If

    End Sub

    Private Sub Display_EI()

        If (FehlerA OrElse FehlerB) Then
            SetCanvasColor(Canvas_EI, Brush_aktiv)
        Else
            SetCanvasColor(Canvas_EI, Brush_passiv)
        End If

        ' Exactly one of the two earth-electrode drawings is visible: the TN variant, or the
        ' shared TT/IT variant.
        If (NetzsystemTyp = clsNetzsystem.enumTyp.TN) Then
            Canvas_EI_TN.Opacity = 1
            Canvas_EI_TT_IT.Opacity = 0
        Else
            Canvas_EI_TN.Opacity = 0
            Canvas_EI_TT_IT.Opacity = 1
        End If

    End Sub

    Private Sub Display_ET()

        ' In an IT network this part stays gray even with a fault. For example, FehlerB set with
        ' an IT network gives the passive brush.
        If (FehlerA OrElse FehlerB) AndAlso (NetzsystemTyp <> clsNetzsystem.enumTyp.IT) Then
            SetCanvasColor(Canvas_ET, Brush_aktiv)
        Else
            SetCanvasColor(Canvas_ET, Brush_passiv)
        End If

        If (NetzsystemTyp = clsNetzsystem.enumTyp.IT) Then
            Canvas_ET_IT.Opacity = 1
            Canvas_ET_TT_TN.Opacity = 0
        Else
            Canvas_ET_IT.Opacity = 0
            Canvas_ET_TT_TN.Opacity = 1
        End If

    End Sub

    ''' <summary>
    ''' Public entry for recolouring. Any exception from the tree walk is swallowed, so one failing
    ''' canvas does not stop the remaining routines in Display; that canvas may be left partly
    ''' recoloured.
    ''' </summary>
    Public Sub SetCanvasColor(ByVal ParentCanvas As Canvas, ByVal StrokeBrush As Media.Brush)

        Try
            _SetCanvasColor(ParentCanvas, StrokeBrush)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Depth-first walk over the visual children of Parent. A Schaltelement receives the brush
    ''' through its own StrokeBrush property, and its children are not visited. An Ellipse gets the
    ''' brush as Fill, and every other Shape gets it as Stroke. Any other element is searched
    ''' recursively.
    ''' </summary>
    Private Function _SetCanvasColor(ByVal Parent As FrameworkElement, ByVal StrokeBrush As Media.Brush) As Boolean

        Dim Element As FrameworkElement
        Dim s As Shapes.Shape

        ' GetChildrenCount returns 0 for an element without children, which makes the range 0 To
        ' -1 and skips the loop.
        For n As Integer = 0 To VisualTreeHelper.GetChildrenCount(Parent) - 1

            Element = VisualTreeHelper.GetChild(Parent, n)

            If (TypeOf (Element) Is Schaltelement) Then
                CType(Element, Schaltelement).StrokeBrush = StrokeBrush
            ElseIf (TypeOf (Element) Is Shapes.Shape) Then
                s = CType(Element, Shapes.Shape)
                If (TypeOf (Element) Is Shapes.Ellipse) Then
                    s.Fill = StrokeBrush
                Else
                    s.Stroke = StrokeBrush
                End If
            Else
                Call _SetCanvasColor(Element, StrokeBrush)
            End If

        Next

    End Function

End Class
