' Shows a short-circuit marker for one resistor of a load: a single-phase or three-phase lightning
' symbol, an optional measurement display and a blinking animation. Init must run first. It stores
' the animation settings, load, resistor and fault button, then RunTimeDisplay copies the load
' type and the resistor's present flag into the dependency properties, whose setters each call
' Display. Later changes arrive through the resistor's ValueChanged event and the animation's
' PropertyChanged event, and both again go through RunTimeDisplay. Hovering the polygon highlights
' it and previews the lightning, and clicking toggles the resistor's short.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports WPFControls
Partial Public Class Kurzschluss

#Region "Eigenschaften"

    Private Animation As clsAnimation

    Private Verbraucher As clsVerbraucherBase
    Private Widerstand As clsWiderstandBase
    Private FehlerButton As ImageButton
    ''' <summary>
    ''' The CLR setters below call Display after storing, so only assignments made through these
    ''' wrappers redraw. Values set from XAML or bindings go to SetValue directly.
    ''' </summary>
    Public Shared VerbrauchertypProperty As DependencyProperty = DependencyProperty.Register("Verbrauchertyp", GetType(clsVerbraucherBase.enumVerbraucherTyp), GetType(Kurzschluss), New PropertyMetadata(clsVerbraucherBase.enumVerbraucherTyp.einphasig))
    Public Shared VorhandenProperty As DependencyProperty = DependencyProperty.Register("Vorhanden", GetType(Boolean), GetType(Kurzschluss), New PropertyMetadata(False))
    Public Shared PhaseProperty As DependencyProperty = DependencyProperty.Register("Phase", GetType(Integer), GetType(Kurzschluss), New PropertyMetadata(1))

    Public Property Phase As Integer
        Get
            Return GetValue(Kurzschluss.PhaseProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(PhaseProperty, value)
            Display()
        End Set
    End Property

    Public Property Verbrauchertyp As clsVerbraucherBase.enumVerbraucherTyp
        Get
            Return GetValue(Kurzschluss.VerbrauchertypProperty)
        End Get
        Set(ByVal value As clsVerbraucherBase.enumVerbraucherTyp)
            SetValue(VerbrauchertypProperty, value)
            Display()
        End Set
    End Property

    Public Property Vorhanden As Boolean
        Get
            Return GetValue(Kurzschluss.VorhandenProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(VorhandenProperty, value)
            Display()
        End Set
    End Property

    ''' <summary>
    ''' This display is optional. When it is set, Display fills it with the resistor's Titel2 and
    ''' resistance while a short is present, and hides it otherwise.
    ''' </summary>
    Private _MesswertAnzeige As GebundenerMesswert
    Public Property MesswertAnzeige() As GebundenerMesswert
        Get
            Return _MesswertAnzeige
        End Get
        Set(ByVal value As GebundenerMesswert)
            _MesswertAnzeige = value
        End Set
    End Property

#End Region

#Region "Initialisierung"

    ''' <summary>
    ''' Must run before RunTimeDisplay or any handler, because those read these references without
    ''' null checks, apart from FehlerButton. Every call adds handlers again, so a second call makes
    ''' each event run RunTimeDisplay twice.
    ''' </summary>
    Public Sub Init(ByVal Animation As clsAnimation, ByVal Verbraucher As clsVerbraucherBase, ByVal Widerstand As clsWiderstandBase, ByVal FehlerButton As ImageButton)

        Me.Animation = Animation

        Me.Verbraucher = Verbraucher
        Me.Widerstand = Widerstand
        Me.FehlerButton = FehlerButton
        RunTimeDisplay()
        AddHandler Widerstand.ValueChanged, AddressOf OnValueChanged
        AddHandler Animation.PropertyChanged, AddressOf onEingabedatenChanged

    End Sub

    ''' <summary>
    ''' Assigning Verbrauchertyp and then Vorhanden runs Display once per setter. The fault button's
    ''' selection mirrors the present flag, and the blink is started or stopped to match
    ''' Animation.Modus.
    ''' </summary>
    Public Sub RunTimeDisplay()
        Me.Verbrauchertyp = Verbraucher.Typ
        Me.Vorhanden = Widerstand.Vorhanden
        If Not FehlerButton Is Nothing Then
            FehlerButton.IsSelected = Me.Vorhanden
        End If

        AnimationExecute()

    End Sub


    Private Sub ZeigeBlitz()

        ' Only einphasig uses the single-phase canvas; every other type shows the three-phase one.
        If Verbrauchertyp = clsVerbraucherBase.enumVerbraucherTyp.einphasig Then
            Canvas_dreiphasig.Opacity = 0.0
            Canvas_einphasig.Opacity = 1.0
        Else

            Canvas_dreiphasig.Opacity = 1.0
            Canvas_einphasig.Opacity = 0.0


            ' Phase 1 shows Phase1 and phase 3 shows Phase3. Phase 2 hides both, and any other
            ' value leaves the opacities unchanged.
            Select Case Phase
                Case 1
                    Phase1.Opacity = 1.0
                    Phase3.Opacity = 0.0
                Case 2
                    Phase1.Opacity = 0.0
                    Phase3.Opacity = 0.0
                Case 3
                    Phase1.Opacity = 0.0
                    Phase3.Opacity = 1.0
            End Select

        End If

    End Sub

    Public Sub LoescheBlitz()
        Canvas_dreiphasig.Opacity = 0.0
        Canvas_einphasig.Opacity = 0.0

    End Sub


    ''' <summary>
    ''' Clears the hover mark first, then either shows the lightning and measurement or hides both.
    ''' Exceptions are caught at each level, for example when Widerstand is still unset in the
    ''' designer.
    ''' </summary>
    Private Sub Display()

        Try
            Unmark()


            If Vorhanden Then

                ZeigeBlitz()

                Try
                    If Not Me.MesswertAnzeige Is Nothing Then
                        Try
                            With Me.MesswertAnzeige
                                .K2 = Widerstand.Titel2
                                .Value = Widerstand.Widerstand
                                .Visibility = Visibility.Visible
                            End With
                        Catch ex As Exception

                        End Try
                    End If

                Catch ex As Exception

                End Try


            Else

                LoescheBlitz()

                Try
                    If Not Me.MesswertAnzeige Is Nothing Then
                        Try
                            Me.MesswertAnzeige.Visibility = Visibility.Hidden
                        Catch ex As Exception

                        End Try
                    End If

                Catch ex As Exception

                End Try

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Shows the lightning even when no short is present, as a hover preview.
    ''' </summary>
    Public Sub Mark()
        MarkPolygon.Opacity = 1
        ZeigeBlitz()
    End Sub


    Public Sub Unmark()
        MarkPolygon.Opacity = 0.0
        ' Removes the lightning only when no short exists, so leaving the hover area never hides a
        ' real short's marker.
        If Not Vorhanden Then
            LoescheBlitz()
        End If

    End Sub

#End Region

    Private Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

    ''' <summary>
    ''' Only the Animationsmodus property triggers a refresh.
    ''' </summary>
    Public Sub onEingabedatenChanged(ByVal sender As Object, ByVal args As System.ComponentModel.PropertyChangedEventArgs)
        If args.PropertyName = "Animationsmodus" Then
            RunTimeDisplay()
        End If
    End Sub

    Private Sub Kurzschluss_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' Only flips the resistor's flag. This control redraws when RunTimeDisplay runs, for
        ' example from the ValueChanged handler added in Init.
        Me.Widerstand.Vorhanden = Not Me.Widerstand.Vorhanden
    End Sub

    ''' <summary>
    ''' The linked frame is unmarked only while a short is present, because only then is the
    ''' measurement display visible.
    ''' </summary>
    Private Sub Polygon_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles MarkPolygon.MouseLeave
        Try
            Unmark()
            If Not MesswertAnzeige Is Nothing Then
                If Vorhanden Then
                    If Not MesswertAnzeige Is Nothing Then
                        MesswertAnzeige.LinkedMouseFrame.Unmark()
                    End If
                End If
            End If


        Catch ex As Exception

        End Try

    End Sub


    Private Sub Polygon_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles MarkPolygon.MouseEnter

        Try
            Mark()

            If Not MesswertAnzeige Is Nothing Then
                If Vorhanden Then
                    If Not MesswertAnzeige Is Nothing Then
                        MesswertAnzeige.LinkedMouseFrame.Mark()
                    End If
                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' In the designer, neither Init nor the Loaded draw runs, so each layout pass redraws from the
    ''' XAML property values.
    ''' </summary>
    Private Sub Me_LayoutUpdated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LayoutUpdated
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub


    Private Sub Me_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub

#Region "Animation"

    Private Sub AnimationExecute()
        If Animation.Modus Then
            BlitzAnimationStart()
        Else
            BlitzAnimationStopp()
        End If
    End Sub


    Dim sbRahmen, sbBlitz As Storyboard

    Private Sub BlitzAnimationStopp()

        If sbBlitz IsNot Nothing Then
            sbBlitz.Stop()
            sbBlitz.Children.Clear()
        End If

    End Sub

    Private Sub BlitzAnimationStart()

        ' Skipped while the blink is active, so repeated RunTimeDisplay calls do not restart it.
        ' The one storyboard is stopped and emptied before the new animation is added, so its
        ' children never pile up.
        If sbBlitz Is Nothing OrElse sbBlitz.GetCurrentState <> Media.Animation.ClockState.Active Then
            Dim daBlitz As New DoubleAnimation
            daBlitz.From = 0.0
            daBlitz.To = 1.0
            ' Without a set Duration, one cycle lasts one second, so SpeedRatio 2 makes each
            ' 0-to-1 blink 0.5 s. FillBehavior.Stop returns Opacity to its base value when the
            ' storyboard stops.
            daBlitz.FillBehavior = FillBehavior.Stop
            daBlitz.RepeatBehavior = RepeatBehavior.Forever
            daBlitz.SpeedRatio = 2.0
            Storyboard.SetTarget(daBlitz, Me.Blitz)
            Storyboard.SetTargetProperty(daBlitz, New PropertyPath("Opacity"))


            If sbBlitz Is Nothing Then
                sbBlitz = New Storyboard
            Else
                sbBlitz.Stop()
                sbBlitz.Children.Clear()

            End If

            sbBlitz.Children.Add(daBlitz)

            sbBlitz.Begin()
        End If
    End Sub

#End Region

End Class
