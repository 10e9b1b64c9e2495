' Shows a resistance value and its linked measurement display for TT, IT and any other type except
' TN, and hides both when the type is TN. Init stores the impedance, fills the display once and
' subscribes to ValueChanged. The Loaded event and each layout pass refresh the network type from
' clsMain.Eingabedaten, and setting it runs Display.
Imports System.Windows
Imports System.Windows.Controls

Public Class RL16_TT_IT
    Inherits UserControl

#Region "Eigenschaften"
    ''' <summary>
    ''' Defaults to TT; the TN check in Display treats this like any other non-TN type.
    ''' </summary>
    Public Shared NetzsystemTypProperty As DependencyProperty = DependencyProperty.Register("NetzsystemTyp", GetType(clsNetzsystem.enumTyp), GetType(RL16_TT_IT), New PropertyMetadata(clsNetzsystem.enumTyp.TT))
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

            If value Is Nothing = False Then
                value.MouseFrame.LinkedMouseFrame = myMouseFrame
                myMouseFrame.LinkedMouseFrame = value.MouseFrame

            End If
        End Set
    End Property
#End Region

#Region "Initialisierung"

    Public Sub Init(Impedanz As clsImpedanz)
        Me.Impedanz = Impedanz

        RunTimeDisplay()
        ' Subscribed only after the first refresh; each later ValueChanged from the impedance runs
        ' RunTimeDisplay again.
        AddHandler Impedanz.ValueChanged, AddressOf OnValueChanged
    End Sub

    Public Sub RunTimeDisplay()
        Try
            NetzsystemTyp = clsMain.Eingabedaten.Netzsystem.Typ

            If Me.MesswertAnzeige Is Nothing = False Then
                Try
                    Me.MesswertAnzeige.K2 = Impedanz.Titel2

                    ' Widerstand goes to Value and Titel2 goes to K2; a failing read, such as
                    ' Impedanz still being Nothing before Init, is swallowed here.
                    Me.MesswertAnzeige.Value = Impedanz.Widerstand
                Catch ex As Exception


                End Try
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Sub Display()
        If NetzsystemTyp = clsNetzsystem.enumTyp.TN Then

            ' Opacity 0 keeps the control in the layout, so hit testing is switched off too, which
            ' stops the invisible control from catching the mouse.
            Me.Opacity = 0
            Me.IsHitTestVisible = False

        Else

            Me.Opacity = 1
            Me.IsHitTestVisible = True

        End If


        ' Without a linked display, only the control itself is toggled.
        If Me.MesswertAnzeige Is Nothing = False Then

            If NetzsystemTyp = clsNetzsystem.enumTyp.TN Then

                Me.MesswertAnzeige.Opacity = 0
                Me.MesswertAnzeige.IsHitTestVisible = False

            Else

                Me.MesswertAnzeige.Opacity = 1
                Me.MesswertAnzeige.IsHitTestVisible = True

            End If


        End If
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
