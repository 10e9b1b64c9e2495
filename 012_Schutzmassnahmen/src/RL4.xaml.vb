' Shows a resistance value regardless of network type by copying Titel2 and Widerstand from the
' stored impedance into the linked measurement display. Init stores the impedance, fills the
' display once and subscribes to ValueChanged, and the Loaded event refreshes the display again at
' run time.
Imports System.Windows
Imports System.Windows.Controls

Public Class RL4
    Inherits UserControl

#Region "Eigenschaften"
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
        AddHandler Impedanz.ValueChanged, AddressOf OnValueChanged
    End Sub

    ''' <summary>
    ''' Does nothing until MesswertAnzeige is assigned; before Init, Impedanz is Nothing, so the
    ''' reads fail and the inner Catch ignores the error.
    ''' </summary>
    Private Sub RunTimeDisplay()
        Try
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
#End Region

#Region "Ereignisse"
    Public Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

    Private Sub Me_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The refresh runs only at run time, never in the designer.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) = False Then
            RunTimeDisplay()

        End If
    End Sub
#End Region

End Class
