' Draws a protective-earth conductor segment whose picture depends on the grid system type and on
' whether a linked clsUnterbrecher is open. Init stores the breaker model and subscribes to its
' ValueChanged. Loaded, clicks and change events all go through RunTimeDisplay, which copies the
' grid type and breaker state into the control before Display sets the canvas opacities.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Public Class PE_L1

    Public Shared NetzsystemTypProperty As DependencyProperty = DependencyProperty.Register("NetzsystemTyp", GetType(clsNetzsystem.enumTyp), GetType(PE_L1), New PropertyMetadata(clsNetzsystem.enumTyp.TN))
    Public Property NetzsystemTyp As clsNetzsystem.enumTyp
        Get
            Return CInt(GetValue(NetzsystemTypProperty))
        End Get
        Set(value As clsNetzsystem.enumTyp)
            SetValue(NetzsystemTypProperty, value)
            ' XAML and bindings set the value through SetValue directly and skip this wrapper, so
            ' Display runs only for assignments made in code.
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
    ''' <summary>
    ''' The breaker must not be Nothing, because RunTimeDisplay reads its state right away, before
    ''' the ValueChanged handler is attached.
    ''' </summary>
    Public Sub Init(Unterbrecher As clsUnterbrecher)
        Me.Unterbrecher = Unterbrecher

        RunTimeDisplay()
        AddHandler Unterbrecher.ValueChanged, AddressOf OnValueChanged
    End Sub

    Public Sub RunTimeDisplay()
        If clsMain.Eingabedaten IsNot Nothing Then NetzsystemTyp = clsMain.Eingabedaten.Netzsystem.Typ

        Unterbrochen = Unterbrecher.unterbrochen

        Display()
    End Sub

    Private Sub Display()
        Try
            ' With TN and the breaker open, TN_Canvas gets 1, TT_IT_Canvas 0,
            ' TN_unterbrochenCanvas 1 and TN_verbundenCanvas 0. TT and IT show only TT_IT_Canvas
            ' and leave the TN sub-canvases as they were.
            Select Case NetzsystemTyp
                Case clsNetzsystem.enumTyp.TN
                    TN_Canvas.Opacity = 1
                    TT_IT_Canvas.Opacity = 0

                    If Unterbrochen Then
                        TN_unterbrochenCanvas.Opacity = 1
                        TN_verbundenCanvas.Opacity = 0
                    Else
                        TN_unterbrochenCanvas.Opacity = 0
                        TN_verbundenCanvas.Opacity = 1
                    End If
                Case clsNetzsystem.enumTyp.TT, clsNetzsystem.enumTyp.IT
                    TN_Canvas.Opacity = 0
                    TT_IT_Canvas.Opacity = 1
            End Select
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Unterbrecher_Schalter_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles MyBase.MouseLeftButtonDown
        Unterbrecher.unterbrochen = Not Unterbrecher.unterbrochen
        RunTimeDisplay()
    End Sub

    Public Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

    Private Sub Me_LayoutUpdated(sender As Object, e As System.EventArgs) Handles MyBase.LayoutUpdated
        Try
            ' This runs on every layout pass, so the picture follows input changes. When
            ' Eingabedaten is Nothing, the exception is caught and the picture stays as it was.
            NetzsystemTyp = clsMain.Eingabedaten.Netzsystem.Typ
            Display()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If DesignerProperties.GetIsInDesignMode(Me) Then Return
        RunTimeDisplay()
    End Sub

End Class
