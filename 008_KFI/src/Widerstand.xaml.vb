''' <summary>
''' A WPF control that shows a resistance object's value on a linked measurement display and ties
''' its own mouse frame to that display's frame in both directions. Init stores the resistance,
''' pushes title, value and digit count to the display, and subscribes to ValueChanged so every
''' change runs Display again. Display also runs once on Loaded at runtime, and on every layout pass
''' in the designer. Each write to the display sits inside Try blocks that swallow exceptions, so a
''' failure leaves the display unchanged.
''' </summary>
Public Class Widerstand
    ''' <summary>
    ''' Stays Nothing until Init runs; if Loaded fires first, Display fails inside its Try and the
    ''' display stays as it was.
    ''' </summary>
    Private mWiderstand As clsWiderstandBase
    Private _MesswertAnzeige As GebundenerMesswert

    Public Property LinkedMouseFrame() As WPFControls.MouseFrame
        Get
            Return myMouseFrame.LinkedMouseFrame
        End Get
        Set(ByVal value As WPFControls.MouseFrame)
            ' This links both frames to each other; assigning Nothing clears only this side.
            myMouseFrame.LinkedMouseFrame = value
            If Not value Is Nothing Then
                value.LinkedMouseFrame = MouseFrame
            End If
        End Set
    End Property

    Public Property MesswertAnzeige() As GebundenerMesswert
        Get
            Return _MesswertAnzeige
        End Get
        Set(ByVal value As GebundenerMesswert)
            ' Assigning Nothing only drops the reference; both frame links stay as they were.
            _MesswertAnzeige = value
            If Not value Is Nothing Then
                ' Both directions are set, so each frame points at the other and replaces any
                ' earlier partner.
                value.MouseFrame.LinkedMouseFrame = myMouseFrame
                myMouseFrame.LinkedMouseFrame = value.MouseFrame
            End If
        End Set
    End Property

    Public ReadOnly Property MouseFrame() As WPFControls.MouseFrame
        Get
            Return myMouseFrame
        End Get
    End Property

    ''' <summary>
    ''' MesswertAnzeige must be set before Init, because K2 and SignificantDigits are pushed only
    ''' here.
    ''' </summary>
    Public Sub Init(ByVal Wiederstand As clsWiderstandBase)
        mWiderstand = Wiederstand
        Display()
        InitDisplay()
        ' Each Init call adds another handler, so calling it twice on the same object makes every
        ' change run Display twice.
        AddHandler Wiederstand.ValueChanged, AddressOf OnValueChanged
    End Sub

    Private Sub InitDisplay()
        Try
            If Not MesswertAnzeige Is Nothing Then
                Try
                    With MesswertAnzeige
                        .K2 = mWiderstand.Titel2
                        ' CInt rounds to the nearest even integer, for example 2.5 becomes 2.
                        .SignificantDigits = CInt(mWiderstand.SignificantDigits)
                    End With
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Display()
        Try
            If Not MesswertAnzeige Is Nothing Then
                Try
                    With MesswertAnzeige
                        .K2 = mWiderstand.Titel2
                        .Value = mWiderstand.Widerstand
                    End With
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub OnValueChanged()
        Display()
    End Sub

    Private Sub Me_LayoutUpdated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LayoutUpdated
        ' LayoutUpdated fires after every layout pass, so refreshing here keeps the designer
        ' preview current; at runtime Loaded does the single initial refresh instead.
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
