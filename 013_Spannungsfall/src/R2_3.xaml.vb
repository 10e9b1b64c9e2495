' Shows three values of a clsImpedanz (Widerstand, Querschnitt and Laenge) in up to three bound
' measurement displays, each labelled with the impedance's Titel2 as K2. Assigning a display links
' its mouse frame and this control's myMouseFrame in both directions. Init stores the impedance,
' fills all three displays and subscribes to ValueChanged, so every change refreshes all three.
' The Loaded handler refreshes again outside the designer, and any error during a refresh is
' swallowed.
Partial Public Class R2_3

    Private Impedanz As clsImpedanz
    Private _MesswertAnzeige As GebundenerMesswert
    Private _MesswertAnzeige2 As GebundenerMesswert
    Private _MesswertAnzeige3 As GebundenerMesswert

    Public Property MesswertAnzeige() As GebundenerMesswert
        Get
            Return _MesswertAnzeige
        End Get
        Set(ByVal value As GebundenerMesswert)
            Me._MesswertAnzeige = value
            If value IsNot Nothing Then
                ' Every display points back through its own LinkedMouseFrame, but this side keeps
                ' a separate slot per display, so the three links do not overwrite each other.
                value.MouseFrame.LinkedMouseFrame = Me.myMouseFrame
                Me.myMouseFrame.LinkedMouseFrame = value.MouseFrame
            End If
        End Set
    End Property

    Public Property MesswertAnzeige2() As GebundenerMesswert
        Get
            Return _MesswertAnzeige2
        End Get
        Set(ByVal value As GebundenerMesswert)
            Me._MesswertAnzeige2 = value
            If value IsNot Nothing Then
                value.MouseFrame.LinkedMouseFrame = Me.myMouseFrame
                ' Uses the second slot on this side, unlike the first display's setter.
                Me.myMouseFrame.LinkedMouseFrame2 = value.MouseFrame
            End If

        End Set
    End Property
    Public Property MesswertAnzeige3() As GebundenerMesswert
        Get
            Return _MesswertAnzeige3
        End Get
        Set(ByVal value As GebundenerMesswert)
            Me._MesswertAnzeige3 = value
            If value IsNot Nothing Then
                value.MouseFrame.LinkedMouseFrame = Me.myMouseFrame
                Me.myMouseFrame.LinkedMouseFrame3 = value.MouseFrame
            End If
        End Set
    End Property

    Public Sub Init(ByVal Impedanz As clsImpedanz)
        Me.Impedanz = Impedanz

        RunTimeDisplay()
        RunTimeDisplay2()
        RunTimeDisplay3()

        ' The handler is attached only after the first refresh, so the displays already hold
        ' current values before any change arrives.
        AddHandler Impedanz.ValueChanged, AddressOf OnValueChanged
    End Sub

    Private Sub RunTimeDisplay()

        Try
            ' An unassigned display is skipped. Impedanz is not checked, so a call before Init
            ' fails inside the inner Try and is silently ignored.
            If Me.MesswertAnzeige IsNot Nothing Then
                Try
                    ' K2 is set before Value. If setting K2 throws, Value is not updated and the
                    ' display keeps its previous number.
                    Me.MesswertAnzeige.K2 = Impedanz.Titel2
                    Me.MesswertAnzeige.Value = Impedanz.Widerstand
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RunTimeDisplay2()

        Try
            If Me.MesswertAnzeige2 IsNot Nothing Then
                Try
                    Me.MesswertAnzeige2.K2 = Impedanz.Titel2
                    Me.MesswertAnzeige2.Value = Impedanz.Querschnitt
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub RunTimeDisplay3()

        Try
            If Me.MesswertAnzeige3 IsNot Nothing Then
                Try
                    Me.MesswertAnzeige3.K2 = Impedanz.Titel2
                    Me.MesswertAnzeige3.Value = Impedanz.Laenge
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception

        End Try
    End Sub


    Public Sub OnValueChanged()
        RunTimeDisplay()
        RunTimeDisplay2()
        RunTimeDisplay3()
    End Sub

    Private Sub Me_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' In the designer no impedance exists yet, so the refresh is skipped there.
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            RunTimeDisplay()
            RunTimeDisplay2()
            RunTimeDisplay3()
        End If

    End Sub

End Class
