' Shows a single-phase or three-phase circuit graphic and keeps a linked measurement display in
' step with an impedance object. Init stores the consumer and impedance, refreshes once and
' subscribes to the impedance's ValueChanged, so every later value change runs RunTimeDisplay
' again. RunTimeDisplay copies the consumer's type into Verbrauchertyp, whose setter redraws
' through Display, then pushes the impedance title and resistance to the display. At design time,
' LayoutUpdated calls Display so the designer shows the chosen type and phase.
Option Infer On

Imports KFI.clsVerbraucherBase.enumVerbraucherTyp
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports WPFControls
Imports KFI
Imports System.Windows.Markup

Partial Public Class RL7
    Inherits UserControl


    Private Verbraucher As clsVerbraucher
    Private Impedanz As clsImpedanz
    Private _MesswertAnzeige As GebundenerMesswert

    ''' <summary>
    ''' Display runs only through this CLR setter, so a value set directly with SetValue redraws
    ''' only when something else calls Display.
    ''' </summary>
    Public Property Verbrauchertyp As KFI.clsVerbraucherBase.enumVerbraucherTyp
        Get
            Return GetValue(VerbrauchertypProperty)
        End Get
        Set(value As KFI.clsVerbraucherBase.enumVerbraucherTyp)
            SetValue(VerbrauchertypProperty, value)
            Display()
        End Set
    End Property
    Public Shared VerbrauchertypProperty As DependencyProperty = _
        DependencyProperty.Register("Verbrauchertyp", GetType(KFI.clsVerbraucherBase.enumVerbraucherTyp), GetType(RL7), _
            New PropertyMetadata(clsVerbraucher.enumVerbraucherTyp.einphasig))

    Public Property Phase As Integer
        Get
            Return GetValue(PhaseProperty)
        End Get
        Set(value As Integer)
            SetValue(PhaseProperty, value)
            Display()
        End Set
    End Property
    Public Shared PhaseProperty As DependencyProperty = _
        DependencyProperty.Register("Phase", GetType(Integer), GetType(RL7), _
            New PropertyMetadata(1))

    ''' <summary>
    ''' Assigning a display links its mouse frame and this control's frame to each other, so
    ''' hovering over either one can highlight both. Nothing is linked for Nothing.
    ''' </summary>
    Public Property MesswertAnzeige As GebundenerMesswert
        Get
            Return _MesswertAnzeige
        End Get
        Set(value As GebundenerMesswert)
            _MesswertAnzeige = value
            If value IsNot Nothing Then
                value.MouseFrame.LinkedMouseFrame = myMouseFrame
                myMouseFrame.LinkedMouseFrame = value.MouseFrame
            End If
        End Set
    End Property

    ''' <summary>
    ''' Verbraucher must be assigned before RunTimeDisplay runs; otherwise reading its Typ throws,
    ''' and the outer Try swallows the exception without updating anything.
    ''' </summary>
    Public Overloads Sub Init(Verbraucher As clsVerbraucher, Impedanz As clsImpedanz)
        Me.Impedanz = Impedanz
        Me.Verbraucher = Verbraucher
        RunTimeDisplay()
        AddHandler Impedanz.ValueChanged, AddressOf OnValueChanged
    End Sub

    Public Sub RunTimeDisplay()
        Try
            ' Assigning through the property runs Display, so the canvases follow the consumer
            ' type.
            Verbrauchertyp = Verbraucher.Typ

            If MesswertAnzeige IsNot Nothing Then
                Try
                    MesswertAnzeige.K2 = Impedanz.Titel2
                    MesswertAnzeige.Value = Impedanz.Widerstand
                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Display()
        Try
            If Verbrauchertyp = einphasig Then
                Canvas_dreiphasig.Opacity = 0
                Canvas_einphasig.Opacity = 1
                ' Exactly one phase marker is shown, chosen by Phase. A Phase outside 1 to 3
                ' matches no case and leaves the markers as they were.
                Select Case Phase
                    Case 1
                        Phase1.Opacity = 1
                        Phase2.Opacity = 0
                        Phase3.Opacity = 0
                    Case 2
                        Phase1.Opacity = 0
                        Phase2.Opacity = 1
                        Phase3.Opacity = 0
                    Case 3
                        Phase1.Opacity = 0
                        Phase2.Opacity = 0
                        Phase3.Opacity = 1
                End Select
            Else
                Canvas_dreiphasig.Opacity = 1
                Canvas_einphasig.Opacity = 0
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

    Private Sub Me_LayoutUpdated(sender As Object, e As EventArgs) Handles Me.LayoutUpdated
        If DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub

    ''' <summary>
    ''' Loaded can fire before Init. In that case Verbraucher is Nothing and RunTimeDisplay exits
    ''' through its caught exception.
    ''' </summary>
    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Not DesignerProperties.GetIsInDesignMode(Me) Then
            RunTimeDisplay()
        End If
    End Sub

End Class
