' Shows a resistance value for TN systems only, and hides both itself and its linked measurement
' display for every other network type. Init stores the impedance, fills the display once and then
' subscribes to ValueChanged so that later changes are copied too. RunTimeDisplay and each layout
' pass take the network type from clsMain.Eingabedaten, and setting that property runs Display,
' which toggles visibility.
Imports System.Windows
Imports System.Windows.Controls

Public Class RL16_TN
    Inherits UserControl

#Region "Eigenschaften"
    Public Shared NetzsystemTypProperty As DependencyProperty = DependencyProperty.Register("NetzsystemTyp", GetType(clsNetzsystem.enumTyp), GetType(RL16_TN), New PropertyMetadata(clsNetzsystem.enumTyp.TN))
    Public Property NetzsystemTyp As clsNetzsystem.enumTyp
        Get
            Return GetValue(NetzsystemTypProperty)
        End Get
        Set(value As clsNetzsystem.enumTyp)
            SetValue(NetzsystemTypProperty, value)
            Display()
        End Set
    End Property

    Private Impedanz As clsImpedanz

    Private _MesswertAnzeige As KFI.GebundenerMesswert
    Public Property MesswertAnzeige As KFI.GebundenerMesswert
        Get
            Return _MesswertAnzeige
        End Get
        Set(value As KFI.GebundenerMesswert)
            _MesswertAnzeige = value

            ' Links the mouse frames in both directions so the control and the display share hover
            ' state; assigning Nothing only clears the field and keeps any links made earlier.
            If value Is Nothing = False Then
                value.MouseFrame.LinkedMouseFrame = myMouseFrame
                myMouseFrame.LinkedMouseFrame = value.MouseFrame

            End If
        End Set
    End Property
#End Region

#Region "Initialisierung"
    Public Sub Init(Impedanz As clsImpedanz)
        ' Must be stored before RunTimeDisplay, which reads Titel2 and Widerstand from it; if
        ' Loaded fires before Init, the field is still Nothing and the inner Try swallows the
        ' failed read.
        Me.Impedanz = Impedanz

        RunTimeDisplay()
        AddHandler Impedanz.ValueChanged, AddressOf OnValueChanged
    End Sub

    Public Sub RunTimeDisplay()
        Try
            ' If the input data or its Netzsystem is Nothing, the exception jumps to the outer
            ' Catch, so the measurement values are not copied either.
            NetzsystemTyp = clsMain.Eingabedaten.Netzsystem.Typ

            If Me.MesswertAnzeige Is Nothing = False Then
                Try
                    Me.MesswertAnzeige.K2 = Impedanz.Titel2

                    Me.MesswertAnzeige.Value = Impedanz.Widerstand
                Catch ex As Exception


                End Try
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Sub Display()
        Try
            If NetzsystemTyp = clsNetzsystem.enumTyp.TN Then

                Me.Opacity = 1
                Me.IsHitTestVisible = True

            Else

                ' Opacity 0 keeps the control in the layout, so hit testing is switched off too,
                ' which stops the invisible control from taking mouse input.
                Me.Opacity = 0
                Me.IsHitTestVisible = False

            End If


            If Me.MesswertAnzeige Is Nothing = False Then

                If NetzsystemTyp = clsNetzsystem.enumTyp.TN Then

                    Me.MesswertAnzeige.Opacity = 1
                    Me.MesswertAnzeige.IsHitTestVisible = True

                Else

                    Me.MesswertAnzeige.Opacity = 0
                    Me.MesswertAnzeige.IsHitTestVisible = False

                End If


            End If

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Ereignisse"
    Public Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

    Private Sub Me_LayoutUpdated(sender As Object, e As System.EventArgs) Handles Me.LayoutUpdated
        Try
            NetzsystemTyp = clsMain.Eingabedaten.Netzsystem.Typ
            Display()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Me_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) = False Then
            RunTimeDisplay()

        End If
    End Sub
#End Region

End Class
