' Draws a PE conductor section that may or may not contain a breaker, showing it open or closed
' from an optional clsUnterbrecher model. Every entry point checks the model for Nothing, so the
' control also works without Init. RunTimeDisplay copies the model state in through the
' Unterbrochen setter, and that setter redraws.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Public Class PE_L7

    ''' <summary>
    ''' Defaults to True, so the breaker symbol is shown unless the flag is cleared.
    ''' </summary>
    Public Shared UnterbrecherVorhandenProperty As DependencyProperty = DependencyProperty.Register("UnterbrecherVorhanden", GetType(Boolean), GetType(PE_L7), New PropertyMetadata(True))
    Public Property UnterbrecherVorhanden As Boolean
        Get
            Return GetValue(UnterbrecherVorhandenProperty)
        End Get
        Set(value As Boolean)
            SetValue(UnterbrecherVorhandenProperty, value)
            Display()
        End Set
    End Property

    Public Property Unterbrochen As Boolean
        Get
            Return myUnterbrecher.Unterbrochen
        End Get
        Set(value As Boolean)
            myUnterbrecher.Unterbrochen = value
            Display()
        End Set
    End Property

    Dim Unterbrecher As clsUnterbrecher
    Public Sub Init(Unterbrecher As clsUnterbrecher)
        Me.Unterbrecher = Unterbrecher
        RunTimeDisplay()
        If Unterbrecher IsNot Nothing Then AddHandler Unterbrecher.ValueChanged, AddressOf OnValueChanged
    End Sub

    Public Sub RunTimeDisplay()
        If Unterbrecher IsNot Nothing Then
            ' The setter already calls Display, so only the branch without a model needs an
            ' explicit redraw.
            Unterbrochen = Unterbrecher.unterbrochen
        Else
            Display()
        End If
    End Sub

    Private Sub Display()
        Try
            ' Without a breaker the segment is always drawn as connected, whatever Unterbrochen
            ' holds. For example, Unterbrochen True still gives verbundenCanvas 1 and
            ' unterbrochenCanvas 0.
            If UnterbrecherVorhanden Then
                myUnterbrecher.Opacity = 1
                If Unterbrochen Then
                    verbundenCanvas.Opacity = 0
                    unterbrochenCanvas.Opacity = 1
                Else
                    verbundenCanvas.Opacity = 1
                    unterbrochenCanvas.Opacity = 0
                End If
            Else
                myUnterbrecher.Opacity = 0
                verbundenCanvas.Opacity = 1
                unterbrochenCanvas.Opacity = 0
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Unterbrecher_Schalter_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles MyBase.MouseLeftButtonDown
        If Unterbrecher IsNot Nothing Then Unterbrecher.unterbrochen = Not Unterbrecher.unterbrochen
        RunTimeDisplay()
    End Sub

    Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

    Private Sub Me_LayoutUpdated(sender As Object, e As System.EventArgs) Handles MyBase.LayoutUpdated
        ' Redraws from the control's own state only and reads no input data here.
        Display()
    End Sub

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If DesignerProperties.GetIsInDesignMode(Me) Then Return
        RunTimeDisplay()
    End Sub

End Class
