' Shows a switch control bound to a clsFI object. A click flips its Vorhanden flag. The object's
' ValueChanged event calls Display, which swaps the ein and aus visuals and the background, and
' shows Strom_IdN in the linked MesswertAnzeige or hides it. Init must run before any click,
' because the click handler reads FI.
Imports KFI
Imports System.Windows.Media

Partial Public Class FI_Schalter

    Private FI As clsFI

    Private _MesswertAnzeige As GebundenerMesswert

    Public Property MesswertAnzeige As GebundenerMesswert
        Get
            Return _MesswertAnzeige

        End Get
        Set(value As GebundenerMesswert)
            _MesswertAnzeige = value
            If value IsNot Nothing Then

                ' Links the two mouse frames in both directions, so each frame refers to the
                ' other.
                value.MouseFrame.LinkedMouseFrame = myMouseFrame
                myMouseFrame.LinkedMouseFrame = value.MouseFrame

            End If
        End Set
    End Property

    Public Sub Init(ByVal FI As clsFI)

        Me.FI = FI
        ' Draws the current state once before subscribing, so the control is correct without
        ' waiting for a change.
        Display()
        AddHandler FI.ValueChanged, AddressOf OnValueChanged

    End Sub

    Private Sub Display()

        ' Any exception here is swallowed, for example a null FI before Init, and the visuals then
        ' stay as they were.
        Try

            If FI.Vorhanden Then

                ein.Opacity = 1
                aus.Opacity = 0
                HintergrundBorder.Background = New SolidColorBrush(Colors.White)


                If MesswertAnzeige IsNot Nothing Then

                    Try

                        MesswertAnzeige.Visibility = System.Windows.Visibility.Visible
                        MesswertAnzeige.Value = FI.Strom_IdN

                    Catch ex As Exception

                    End Try

                End If

            Else

                ein.Opacity = 0
                aus.Opacity = 1
                HintergrundBorder.Background = New SolidColorBrush(Colors.Transparent)

                If MesswertAnzeige IsNot Nothing Then

                    Try

                        MesswertAnzeige.Visibility = System.Windows.Visibility.Collapsed

                    Catch ex As Exception

                    End Try

                End If

            End If


        Catch ex As Exception

        End Try

    End Sub

    Private Sub FI_Schalter_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown

        ' Nothing is redrawn here, so the new state appears only if FI raises ValueChanged.
        FI.Vorhanden = Not FI.Vorhanden

    End Sub

    Sub OnValueChanged()

        Display()

    End Sub

    Private Sub Me_LayoutUpdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LayoutUpdated
        ' Redraws on every layout pass only in design mode; at runtime, Loaded and ValueChanged
        ' drive Display.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub

    Private Sub Me_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub
End Class
