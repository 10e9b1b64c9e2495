' A WPF control that switches between a connected and an interrupted picture, and turns and
' mirrors itself around the point (15,15). Its state lives in four dependency properties, and each
' property's CLR setter stores the value and then calls Display. Display sets the canvas opacities
' from that state and replaces RenderTransform. Values applied through bindings or styles go
' straight to the property system and skip these setters, so for them Display runs only from
' Loaded at runtime or LayoutUpdated in the designer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class Unterbrecher
    Public Shared UnterbrochenProperty As DependencyProperty = DependencyProperty.Register("Unterbrochen", GetType(Boolean), GetType(Unterbrecher), New PropertyMetadata(False))
    Public Property Unterbrochen() As Boolean
        Get
            Return GetValue(UnterbrochenProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(UnterbrochenProperty, value)
            Display()
        End Set
    End Property
    Public Shared WinkelProperty As DependencyProperty = DependencyProperty.Register("Winkel", GetType(Double), GetType(Unterbrecher), New PropertyMetadata(0.0#))
    Public Property Winkel() As Double
        Get
            Return GetValue(WinkelProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(WinkelProperty, value)
            Display()
        End Set
    End Property
    Public Shared SpiegelnProperty As DependencyProperty = DependencyProperty.Register("Spiegeln", GetType(Boolean), GetType(Unterbrecher), New PropertyMetadata(False))
    Public Property Spiegeln() As Boolean
        Get
            Return GetValue(SpiegelnProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(SpiegelnProperty, value)
            Display()
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True and is consulted only while Unterbrochen is set.
    ''' </summary>
    Public Shared LeitungDarstellenProperty As DependencyProperty = DependencyProperty.Register("LeitungDarstellen", GetType(Boolean), GetType(Unterbrecher), New PropertyMetadata(True))
    Public Property LeitungDarstellen() As Boolean
        Get
            Return GetValue(LeitungDarstellenProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(LeitungDarstellenProperty, value)
            Display()
        End Set
    End Property

    Private Sub Display()
        Try
            ' In the connected branch LeitungUnterbrochenCanvas keeps whatever opacity it had
            ' before.
            If Unterbrochen Then
                verbundenCanvas.Opacity = 0.0#
                unterbrochenCanvas.Opacity = 1.0#
                If LeitungDarstellen Then
                    LeitungUnterbrochenCanvas.Opacity = 1.0#
                Else
                    LeitungUnterbrochenCanvas.Opacity = 0.0#
                End If
            Else
                verbundenCanvas.Opacity = 1.0#
                unterbrochenCanvas.Opacity = 0.0#
            End If
            ' A new group is built on each call, so earlier transforms never accumulate. Children
            ' apply in order, rotation first and then the mirror, both about (15,15). For example,
            ' with Winkel 90 and Spiegeln set, the control turns a quarter turn and is then
            ' flipped horizontally about x=15.
            Dim MyTransform As TransformGroup = New TransformGroup
            Dim Drehung As Transform = New RotateTransform
            Drehung.SetValue(RotateTransform.CenterXProperty, 15.0#)
            Drehung.SetValue(RotateTransform.CenterYProperty, 15.0#)
            Drehung.SetValue(RotateTransform.AngleProperty, Winkel)
            MyTransform.Children.Add(Drehung)
            Dim Skalierung As Transform = New ScaleTransform
            Skalierung.SetValue(ScaleTransform.CenterXProperty, 15.0#)
            Skalierung.SetValue(ScaleTransform.CenterYProperty, 15.0#)
            ' IIf returns Object, so CDbl turns the chosen -1 or 1 into the Double the property
            ' requires.
            Skalierung.SetValue(ScaleTransform.ScaleXProperty, CDbl(IIf(Spiegeln, -1, 1)))
            MyTransform.Children.Add(Skalierung)
            Me.RenderTransform = MyTransform
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Me_LayoutUpdated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LayoutUpdated
        ' In the designer this runs on every layout pass, so property edits show at once.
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
