' Shows a resistance value and switches between two drawings: one for TN systems, and one shared
' by TT and IT systems. Init stores the impedance and subscribes to its ValueChanged event. From
' then on, each change, the Loaded event and RunTimeDisplay copy Titel2 and Widerstand into the
' linked measurement display. The network type is re-read from clsMain.Eingabedaten on each layout
' pass, so the drawing follows the input data without a notification of its own.
Imports System.Windows
Imports System.Windows.Controls

Public Class RL1
    Inherits UserControl

#Region "Eigenschaften"

    ''' <summary>
    ''' Defaults to TN, so while no input data exists RunTimeDisplay shows the TN drawing.
    ''' </summary>
    Public Shared NetzsystemTypProperty As DependencyProperty = DependencyProperty.Register("NetzsystemTyp", GetType(clsNetzsystem.enumTyp), GetType(RL1), New PropertyMetadata(clsNetzsystem.enumTyp.TN))
    Public Property NetzsystemTyp As clsNetzsystem.enumTyp
        Get
            Return GetValue(NetzsystemTypProperty)
        End Get
        Set(value As clsNetzsystem.enumTyp)
            SetValue(NetzsystemTypProperty, value)
            ' Bindings and styles write through SetValue and skip this setter, so the layout
            ' handler also calls Display itself.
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
        AddHandler Impedanz.ValueChanged, AddressOf OnValueChanged
    End Sub

    Public Sub RunTimeDisplay()
        ' Without input data, Display uses whatever value the property already holds.
        If clsMain.Eingabedaten IsNot Nothing Then NetzsystemTyp = clsMain.Eingabedaten.Netzsystem.Typ Else Display()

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

    Private Sub Display()
        Select Case NetzsystemTyp


            Case clsNetzsystem.enumTyp.TN

                TN.Opacity = 1

                TT_IT.Opacity = 0

            ' Any other type matches neither case and leaves both opacities as they were.
            Case clsNetzsystem.enumTyp.TT, clsNetzsystem.enumTyp.IT

                TN.Opacity = 0

                TT_IT.Opacity = 1

        End Select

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
