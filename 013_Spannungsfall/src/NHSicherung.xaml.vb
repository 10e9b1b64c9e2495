' Displays a clsSicherung's IBemessung, and that value multiplied by 400 and by the square root of
' 3, in up to two bound displays. The mouse frames of those displays are linked both ways to this
' control's frame. Init keeps the source, fills both displays and subscribes to ValueChanged, so
' each later change reruns Display and Display2. A display assigned after Init stays empty until
' the next ValueChanged.
Imports InstromKernel
Public Class NHSicherung

    Dim NHImp As clsSicherung
    Private _MesswertAnzeige As GebundenerMesswert
    Private _MesswertAnzeige2 As GebundenerMesswert


    Public Sub New()

        ' Dieser Aufruf ist fr den Designer erforderlich.
        InitializeComponent()

        ' Fgen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    Property MesswertAnzeige As GebundenerMesswert
        Get
            Return _MesswertAnzeige
        End Get
        Set(value As GebundenerMesswert)
            _MesswertAnzeige = value
            ' Assigning Nothing only clears the field, and the links made for an earlier display
            ' remain.
            If value Is Nothing Then
                Return
            End If
            value.MouseFrame.LinkedMouseFrame = Me.myMouseFrame
            myMouseFrame.LinkedMouseFrame = value.MouseFrame
        End Set
    End Property
    Property MesswertAnzeige2 As GebundenerMesswert
        Get
            Return _MesswertAnzeige2
        End Get
        Set(value As GebundenerMesswert)
            _MesswertAnzeige2 = value
            If value Is Nothing Then
                Return
            End If
            value.MouseFrame.LinkedMouseFrame = Me.myMouseFrame
            myMouseFrame.LinkedMouseFrame2 = value.MouseFrame
        End Set
    End Property
    Public Sub Init(NHSicherung As clsSicherung)
        NHImp = NHSicherung
        Display()
        Display2()
        ' Each Init call adds another subscription, and a source from an earlier call stays
        ' subscribed.
        AddHandler NHSicherung.ValueChanged, AddressOf Me.OnValueChanged
    End Sub

    Sub Display()
        Try
            If MesswertAnzeige Is Nothing Then
                Exit Sub
            End If
            Try
                MesswertAnzeige.Value = NHImp.IBemessung
            Catch ex As Exception
            End Try

        Catch ex As Exception

        End Try
    End Sub

    Sub Display2()
        Try
            If MesswertAnzeige2 Is Nothing Then
                Exit Sub
            End If
            Try
                ' Example: an IBemessung of 63 gives 63 * 400 * 1.7320508, about 43648.
                MesswertAnzeige2.Value = NHImp.IBemessung * 400 * Math.Sqrt(3)
            Catch ex As Exception
            End Try

        Catch ex As Exception

        End Try
    End Sub
    Sub OnValueChanged()
        Display()
        Display2()
    End Sub

End Class
