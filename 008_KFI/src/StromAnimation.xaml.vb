' Draws a conductor polyline whose dashes move to show current flow. Assigning Strom runs
' LeitungAnimationStarten, which chooses visibility, thickness and dash pattern from the current's
' magnitude and sign against the thresholds in the shared Animation object. StromAnimationStart
' then animates the line's StrokeDashOffset in an endless loop. The shared Animation must be
' assigned before Strom is set at runtime.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Public Class StromAnimation
    ''' <summary>
    ''' Shared by every instance, so one assignment sets the mode and thresholds for all conductors.
    ''' </summary>
    Public Shared Animation As clsAnimation

#Region "Eigenschaften"

    Public Shared DashColorProperty As DependencyProperty = DependencyProperty.Register("DashColor", GetType(Media.Color), GetType(StromAnimation), New PropertyMetadata(Colors.Red))
    Public Shared StrokeThicknessProperty As DependencyProperty = DependencyProperty.Register("StrokeThickness", GetType(Double), GetType(StromAnimation), New PropertyMetadata(2.0))
    Public Shared SpeedRatioProperty As DependencyProperty = DependencyProperty.Register("SpeedRatio", GetType(Double), GetType(StromAnimation), New PropertyMetadata(4.0))
    Public Shared StromProperty As DependencyProperty = DependencyProperty.Register("Strom", GetType(Double), GetType(StromAnimation), New PropertyMetadata(0.0))
    Public Shared PointsProperty As DependencyProperty = DependencyProperty.Register("Points", GetType(PointCollection), GetType(StromAnimation), New PropertyMetadata(New PointCollection))
    Public Shared StrokeDashOffsetProperty As DependencyProperty = DependencyProperty.Register("StrokeDashOffset", GetType(Double), GetType(StromAnimation), New PropertyMetadata(0.0))

    ''' <summary>
    ''' These setters copy their value onto Leitung only when assigned through the wrapper. Points
    ''' given in XAML reach Leitung through the Loaded and LayoutUpdated handlers instead.
    ''' </summary>
    Public Property StrokeThickness As Double
        Get
            Return GetValue(StromAnimation.StrokeThicknessProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(StrokeThicknessProperty, value)
            Leitung.StrokeThickness = value
        End Set
    End Property


    Public Property SpeedRatio As Double
        Get
            Return GetValue(StromAnimation.SpeedRatioProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(SpeedRatioProperty, value)
        End Set
    End Property

    Public Property DashColor As Media.Color
        Get
            Dim Dc = GetValue(StromAnimation.DashColorProperty)
            If Dc Is Nothing Then
                Return New Media.Color
            Else
                Return Dc
            End If
        End Get
        Set(ByVal value As Media.Color)

            SetValue(DashColorProperty, value)

            Leitung.Stroke = New SolidColorBrush(value)
        End Set
    End Property

    Public Property StrokeDashOffset As Double
        Get
            Return GetValue(StromAnimation.StrokeDashOffsetProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(StrokeDashOffsetProperty, value)
            Leitung.StrokeDashOffset = value
        End Set
    End Property

    Public Property Strom As Double
        Get
            Return GetValue(StromAnimation.StromProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(StromProperty, value)
            If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
                LeitungAnimationStarten()
            End If

        End Set
    End Property

    Public Property Points As Media.PointCollection
        Get
            Return GetValue(PointsProperty)
        End Get
        Set(ByVal value As Media.PointCollection)
            SetValue(PointsProperty, value)
            Leitung.Points = value
        End Set
    End Property

#End Region



#Region "Leitung Animation"

    Private Function LeitungAnimationStarten() As Boolean

        ' Animates only when the mode is on and the magnitude reaches StromSchwelle. Otherwise the
        ' whole control becomes invisible and the storyboard stops.
        If Animation.Modus AndAlso Math.Abs(Strom) >= Animation.StromSchwelle Then

            Me.Opacity = 1

            Dim DemDashArray As New DoubleCollection

            Dim startOffset As Double
            Dim endOffset As Double

            ' WPF measures dash lengths and dash offset in multiples of StrokeThickness. For
            ' strong current, thickness 4 with 3 on and 2 off gives a 20-pixel period, and the
            ' offset moves 5 units, also 20 pixels. For weak current, thickness 2 with 6 on and 4
            ' off is again 20 pixels, with an offset of 10 units. Shifting by exactly one period
            ' keeps the loop seamless.
            If System.Math.Abs(Strom) >= Animation.StarkStromSchwelle Then

                StrokeThickness = 4
                DemDashArray.Add(3)
                DemDashArray.Add(2)


                ' Positive current runs the offset down to 0 and negative current runs it up from
                ' 0, which reverses the apparent flow. Zero takes the negative branch.
                If Strom > 0 Then
                    startOffset = 5
                    endOffset = 0
                Else
                    startOffset = 0
                    endOffset = 5
                End If
            Else
                StrokeThickness = 2
                DemDashArray.Add(6)
                DemDashArray.Add(4)


                If Strom > 0 Then
                    startOffset = 10
                    endOffset = 0
                Else
                    startOffset = 0
                    endOffset = 10
                End If
            End If


            Leitung.StrokeDashArray = DemDashArray

            StromAnimationStart(startOffset, endOffset)

            Return True

        Else
            Me.Opacity = 0
            StromAnimationStopp()
            Return False

        End If

    End Function


    ''' <summary>
    ''' These hold the offsets of the running animation, so StromAnimationStart can tell when a
    ''' change of strength or direction needs a restart.
    ''' </summary>
    Dim sbStrom As Storyboard
    Dim sbStromVon As Double
    Dim sbStromBis As Double

    ''' <summary>
    ''' FillBehavior.Stop lets the dash offset fall back to its base value once stopped.
    ''' </summary>
    Private Sub StromAnimationStopp()

        If sbStrom IsNot Nothing Then
            sbStrom.Stop()
            sbStrom.Children.Clear()
        End If


    End Sub

    Private Sub StromAnimationStart(ByVal DashOffset_From As Double, ByVal DashOffset_To As Double)

        ' This is skipped while the animation is active, so repeated Strom updates do not restart
        ' the motion. It restarts only when the offsets differ from the running ones.
        If sbStrom Is Nothing OrElse sbStrom.GetCurrentState <> Media.Animation.ClockState.Active OrElse sbStromVon <> DashOffset_From OrElse sbStromBis <> DashOffset_To Then
            Dim DemStromAnimation As New DoubleAnimation
            DemStromAnimation.From = DashOffset_From
            DemStromAnimation.To = DashOffset_To
            DemStromAnimation.FillBehavior = FillBehavior.Stop
            DemStromAnimation.RepeatBehavior = RepeatBehavior.Forever
            ' SpeedRatio is read only here, so a later change applies at the next restart. With
            ' the default one-second duration and the default ratio of 4, each cycle lasts 0.25 s.
            DemStromAnimation.SpeedRatio = SpeedRatio
            Storyboard.SetTarget(DemStromAnimation, Me.Leitung)
            Storyboard.SetTargetProperty(DemStromAnimation, New PropertyPath("StrokeDashOffset"))


            ' The one storyboard is reused, and clearing it before adding keeps two offset
            ' animations from running together.
            If sbStrom Is Nothing Then
                sbStrom = New Storyboard
            Else
                sbStrom.Stop()
                sbStrom.Children.Clear()

            End If

            sbStrom.Children.Add(DemStromAnimation)

            sbStromVon = DashOffset_From
            sbStromBis = DashOffset_To
            sbStrom.Begin()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Points set in XAML bypass the wrapper setter, so they are copied onto Leitung on every
    ''' designer layout pass and once on load at runtime.
    ''' </summary>
    Private Sub Me_LayoutUpdated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LayoutUpdated
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Leitung.Points = Points
        End If
    End Sub


    Private Sub Me_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Leitung.Points = Points
        End If
    End Sub
End Class
