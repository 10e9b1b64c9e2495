' Shows a body-contact picture for the selected entry of a body-contact list, optionally with two
' voltage arrows and their labels, and passes the body resistance to a linked measurement display.
' Init stores the animation settings, the body-contact object and the list, resets the resistance
' to the selected entry's default, and subscribes to value changes and animation-mode changes.
' Those events, the Loaded event and ShowPFeile all lead into Display, which rebuilds the arrows,
' the picture and the blinking storyboard. A left click cycles the selection through Increment.
' The indexed helper properties read the list at Koerperkontakt_N.SelectedIndex, so they rely on
' Init having run.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports SyviNor

Partial Public Class Koerperkontakt
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Extra height of the fault-current arrow over the body-voltage arrow. Example: with U_Hoehe
    ''' 50 and the contact plane at top 300, UB runs from 250 to 300 and UF (height 157, top
    ''' 300-157+107=250) runs from 250 to 407, so both arrows start at the same top.
    ''' </summary>
    Const ST_Pfeil_Hoehe As Double = 107

#Region "Variablen"
    Dim Animation As clsAnimation

    Private KoerperkontaktListe As clsKoerperkontakte
    Private Koerperkontakt_N As clsKoerperkontaktBase
    ''' <summary>
    ''' Static picture of the selected entry, used when AnimationsStufe is -1.
    ''' </summary>
    Private ReadOnly Property ImageSource() As ImageSource
        Get
            Return KoerperkontaktListe.Liste(Koerperkontakt_N.SelectedIndex).Image
        End Get
    End Property
    ''' <summary>
    ''' Picture of one stage of the selected entry; AnimationStart asks for stages 0 to 4.
    ''' </summary>
    Private ReadOnly Property ImageSource(ByVal Stufe As Integer) As ImageSource
        Get
            Return KoerperkontaktListe.Liste(Koerperkontakt_N.SelectedIndex).Image(Stufe)
        End Get
    End Property
    Private ReadOnly Property KoerperkontaktItem() As clsKoerperkontaktItem
        Get
            Return KoerperkontaktListe.Liste(Koerperkontakt_N.SelectedIndex)
        End Get
    End Property

    Private _MesswertAnzeige As GebundenerMesswert
    ''' <summary>
    ''' A non-Nothing display gets its mouse frame cross-linked with this control's frame in both
    ''' directions; setting Nothing leaves the old links as they are.
    ''' </summary>
    Public Property MesswertAnzeige() As GebundenerMesswert
        Get
            Return _MesswertAnzeige
        End Get
        Set(ByVal value As GebundenerMesswert)
            _MesswertAnzeige = value
            If value IsNot Nothing Then
                value.MouseFrame.LinkedMouseFrame = Me.myMouseFrame
                Me.myMouseFrame.LinkedMouseFrame = value.MouseFrame
            End If
        End Set
    End Property

    Private _ShowPfeile As Boolean = False
    ''' <summary>
    ''' Redraws only on an actual change, so setting the same value again costs nothing.
    ''' </summary>
    Public Property ShowPFeile() As Boolean
        Get
            Return _ShowPfeile
        End Get
        Set(ByVal value As Boolean)
            If value <> _ShowPfeile Then
                _ShowPfeile = value
                Display()
            End If
        End Set
    End Property

    ''' <summary>
    ''' One storyboard reused for all stages: created on the first AnimationStart, afterwards only
    ''' stopped and emptied.
    ''' </summary>
    Private sb As Storyboard

    Public ReadOnly Property MouseFrame As WPFControls.MouseFrame
        Get
            Return Me.myMouseFrame
        End Get
    End Property

#End Region

    Public Sub Init(ByVal resourcen As InstromKernel.clsResourcen, ByVal Animation As clsAnimation, ByVal Koerperkontakt As clsKoerperkontaktBase, ByVal KoerperkontaktListe As clsKoerperkontakte)

        Try
            Me.Animation = Animation
            Me.Koerperkontakt_N = Koerperkontakt
            Me.KoerperkontaktListe = KoerperkontaktListe

            ' Takes the default resistance of the entry at the current SelectedIndex before the
            ' first drawing; the handlers are attached only after Display, so this reset does not
            ' run through OnValueChanged.
            Koerperkontakt_N.Koerperwiderstand = KoerperkontaktItem.DefaultValue

            Label_UB.K2 = resourcen.Text("Var_Subscript_Beruehrung")
            Label_UF.K2 = resourcen.Text("Var_Subscript_Fehlerstrom")

            InitDisplay()
            Display()

            AddHandler Koerperkontakt.ValueChanged, AddressOf OnValueChanged

            AddHandler Animation.PropertyChanged, AddressOf onEingabedatenChanged

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try

    End Sub

    Private Sub InitDisplay()
        Try
            If Me.MesswertAnzeige IsNot Nothing Then
                Try
                    ' Errors from the resistance object are swallowed here, leaving the subscript
                    ' unchanged.
                    Me.MesswertAnzeige.K2 = Koerperkontakt_N.WiderstandBase.Titel2
                Catch ex As Exception

                End Try

            End If

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pushes title and resistance to the linked display, shows or hides the arrows, then chooses
    ''' the picture and starts or stops the blinking from Animation.Modus and AnimationsStufe.
    ''' </summary>
    Private Sub Display()
        Try
            If Me.MesswertAnzeige IsNot Nothing Then
                Try
                    Me.MesswertAnzeige.K2 = Koerperkontakt_N.WiderstandBase.Titel2
                    Me.MesswertAnzeige.Value = Koerperkontakt_N.Koerperwiderstand
                Catch ex As Exception
                End Try
            End If

            If ShowPFeile Then
                Me.Label_UB.Opacity = 1
                Me.Label_UF.Opacity = 1
                Me.Pfeil_UB.Opacity = 1
                Me.Pfeil_UF.Opacity = 1

                ' The arrows hang above the contact plane, measured from its Canvas.Top.
                Dim Y0 As Double = Me.KontaktEbene.GetValue(Canvas.TopProperty)

                Me.Pfeil_UB.Height = KoerperkontaktItem.U_Hoehe
                Me.Pfeil_UF.Height = KoerperkontaktItem.U_Hoehe + ST_Pfeil_Hoehe

                Me.Pfeil_UB.SetValue(Canvas.TopProperty, Y0 - Me.Pfeil_UB.Height)
                Me.Pfeil_UF.SetValue(Canvas.TopProperty, Y0 - Me.Pfeil_UF.Height + ST_Pfeil_Hoehe)
            Else
                Me.Label_UB.Opacity = 0
                Me.Label_UF.Opacity = 0
                Me.Pfeil_UB.Opacity = 0
                Me.Pfeil_UF.Opacity = 0

            End If


            If Animation IsNot Nothing Then
                ' In animation mode the base picture shows stage 0 and the chosen stage blinks on
                ' its overlay; stage -1 shows the static picture and stops the storyboard.
                If Animation.Modus Then
                    ' Animation
                    If Koerperkontakt_N.AnimationsStufe = -1 Then
                        Me.KoerperkontaktImage.Source = ImageSource
                    Else
                        Me.KoerperkontaktImage.Source = ImageSource(0)
                    End If
                    If Koerperkontakt_N.AnimationsStufe >= 0 Then
                        AnimationStart(Koerperkontakt_N.AnimationsStufe)
                    Else
                        AnimationStopp()
                    End If

                Else
                    ' Without animation the storyboard is stopped and the stage's picture is shown
                    ' directly.
                    AnimationStopp()

                    If Koerperkontakt_N.AnimationsStufe = -1 Then
                        Me.KoerperkontaktImage.Source = ImageSource
                    Else
                        Me.KoerperkontaktImage.Source = ImageSource(Koerperkontakt_N.AnimationsStufe)
                    End If
                End If
            End If

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    Public Sub Increment()
        ' Wraps to the first entry after the last, e.g. with 3 entries index 2 becomes 0; the
        ' resistance is then reset to the new entry's default.
        If Me.Koerperkontakt_N.SelectedIndex >= KoerperkontaktListe.Liste.Count - 1 Then
            Me.Koerperkontakt_N.SelectedIndex = 0
        Else
            Me.Koerperkontakt_N.SelectedIndex += 1
        End If
        Koerperkontakt_N.Koerperwiderstand = KoerperkontaktItem.DefaultValue
    End Sub

    Private Sub AnimationStopp()
        ' Stopping removes the animated opacity, and clearing drops the old target before the next
        ' start.
        If sb IsNot Nothing Then
            sb.Stop()
            sb.Children.Clear()
        End If
    End Sub

    Private Sub AnimationStart(ByVal Stufe As Integer)
        Try
            ' Opacity pulses from 0 to 1 forever at triple speed; FillBehavior.Stop lets the
            ' overlay return to its own opacity once the storyboard stops.
            Dim myDoubleAnimation As New DoubleAnimation
            myDoubleAnimation.From = 0
            myDoubleAnimation.To = 1
            myDoubleAnimation.FillBehavior = FillBehavior.Stop
            myDoubleAnimation.RepeatBehavior = RepeatBehavior.Forever
            myDoubleAnimation.SpeedRatio = 3

            ' Each stage 0 to 4 has its own overlay image, loaded with that stage's picture and
            ' made the animation's target.
            Select Case Stufe
                Case 0
                    KoerperkontaktImage0.Source = ImageSource(0)
                    Storyboard.SetTarget(myDoubleAnimation, KoerperkontaktImage0)
                Case 1
                    KoerperkontaktImage1.Source = ImageSource(1)
                    Storyboard.SetTarget(myDoubleAnimation, KoerperkontaktImage1)
                Case 2
                    KoerperkontaktImage2.Source = ImageSource(2)
                    Storyboard.SetTarget(myDoubleAnimation, KoerperkontaktImage2)
                Case 3
                    KoerperkontaktImage3.Source = ImageSource(3)
                    Storyboard.SetTarget(myDoubleAnimation, KoerperkontaktImage3)
                Case 4
                    KoerperkontaktImage4.Source = ImageSource(4)
                    Storyboard.SetTarget(myDoubleAnimation, KoerperkontaktImage4)
            End Select

            Storyboard.SetTargetProperty(myDoubleAnimation, New PropertyPath("Opacity"))

            ' An existing storyboard is stopped and emptied first so only one overlay blinks at a
            ' time.
            If sb Is Nothing Then
                sb = New Storyboard
            Else
                sb.Stop()
                sb.Children.Clear()
            End If

            sb.Children.Add(myDoubleAnimation)

            sb.Begin()

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub


    Private Sub Koerperkontakt_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.Increment()
    End Sub

    Public Sub OnValueChanged()
        Display()
    End Sub

    Public Sub onEingabedatenChanged(ByVal sender As System.Object, ByVal args As System.ComponentModel.PropertyChangedEventArgs)
        ' Only a change of "Animationsmodus" triggers a redraw; other animation settings are
        ' ignored here.
        Select Case args.PropertyName
            Case "Animationsmodus"
                Display()
        End Select
    End Sub

    Private Sub Me_LayoutUpdated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LayoutUpdated
        ' In the designer Display runs on every layout pass; at runtime it runs on Loaded instead.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub

    Private Sub Me_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub

End Class
