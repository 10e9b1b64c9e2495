' Shows a clsVerbraucher's Leistung, labelled with its Titel2 as K2, in one bound measurement
' display, and links that display's mouse frame with this control's myMouseFrame in both
' directions. Init stores the consumer, pushes the current value and subscribes to ValueChanged.
' The Loaded handler refreshes again outside the designer. Refresh errors are swallowed, so the
' display just keeps its last value.
Imports System.ComponentModel
Partial Public Class WechselstromVerbraucher

    Private Verbraucher As clsVerbraucher
    Private _MesswertAnzeige As GebundenerMesswert


    Public Property MesswertAnzeige() As GebundenerMesswert
        Get
            Return _MesswertAnzeige
        End Get
        Set(ByVal value As GebundenerMesswert)
            Me._MesswertAnzeige = value
            If value IsNot Nothing Then
                value.MouseFrame.LinkedMouseFrame = Me.myMouseFrame
                Me.myMouseFrame.LinkedMouseFrame = value.MouseFrame
            End If
        End Set
    End Property

    Public Sub Init(ByVal Verbraucher As clsVerbraucher)
        Me.Verbraucher = Verbraucher

        RunTimeDisplay()

        ' Subscribing after the first refresh means the display already shows the current Leistung
        ' before any change arrives, and each later ValueChanged repeats the same refresh.
        AddHandler Verbraucher.ValueChanged, AddressOf OnValueChanged
    End Sub

    Private Sub RunTimeDisplay()

        Try
            If Me.MesswertAnzeige IsNot Nothing Then
                Try
                    Me.MesswertAnzeige.K2 = Verbraucher.Titel2
                    Me.MesswertAnzeige.Value = Verbraucher.Leistung
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception

        End Try
    End Sub


    Public Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

    Private Sub Me_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If Not DesignerProperties.GetIsInDesignMode(Me) Then
            RunTimeDisplay()
        End If

    End Sub

End Class
