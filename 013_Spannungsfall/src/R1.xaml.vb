' Shows the Widerstand, Querschnitt and Laenge of a clsImpedanz in up to three bound displays, and
' labels each of them through K2 with the impedance's Titel2. Setting a display property links
' that display's mouse frame both ways with this control's frame, using link slot 1, 2 or 3 to
' match the property. Init stores the impedance, fills all three displays and subscribes to
' ValueChanged. OnValueChanged and the Loaded handler repeat the same three refreshes, but Loaded
' skips them in design mode. Loaded therefore also fills displays that were assigned after Init
' but before the control loaded.
Imports InstromKernel
Imports DesignerProperties = System.ComponentModel.DesignerProperties
Public Class R1

    Dim Impedanz As clsImpedanz
    Private _MesswertAnzeige As GebundenerMesswert
    Private _MesswertAnzeige2 As GebundenerMesswert
    Private _MesswertAnzeige3 As GebundenerMesswert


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
            ' Nothing only clears the field, and an earlier display keeps its links.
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
    Property MesswertAnzeige3 As GebundenerMesswert
        Get
            Return _MesswertAnzeige3
        End Get
        Set(value As GebundenerMesswert)

            _MesswertAnzeige3 = value
            If value Is Nothing Then
                Return
            End If
            value.MouseFrame.LinkedMouseFrame = Me.myMouseFrame
            ' The third slot keeps this link apart from the links of MesswertAnzeige and
            ' MesswertAnzeige2.
            myMouseFrame.LinkedMouseFrame3 = value.MouseFrame
        End Set
    End Property
    ''' <summary>
    ''' Die Impedanz, an welche das UserUC gebunden ist
    ''' </summary>
    Public Sub Init(ByVal Impedanz As clsImpedanz)
        Me.Impedanz = Impedanz
        RunTimeDisplay()
        RunTimeDisplay2()
        RunTimeDisplay3()
        ' Calling Init again adds another subscription, and the earlier impedance stays subscribed
        ' too.
        AddHandler Impedanz.ValueChanged, AddressOf Me.OnValueChanged
    End Sub

    Private Sub RunTimeDisplay()
        Try
            If MesswertAnzeige Is Nothing Then
                Exit Sub
            End If
            Try
                ' K2 is set before Value. If Impedanz is still Nothing, reading Titel2 throws and
                ' the Catch skips both assignments.
                MesswertAnzeige.K2 = Impedanz.Titel2
                MesswertAnzeige.Value = Impedanz.Widerstand
            Catch ex As Exception
            End Try

        Catch ex As Exception

        End Try
    End Sub
    Private Sub RunTimeDisplay2()
        Try
            If MesswertAnzeige2 Is Nothing Then
                Exit Sub
            End If
            Try
                MesswertAnzeige2.K2 = Impedanz.Titel2
                MesswertAnzeige2.Value = Impedanz.Querschnitt
            Catch ex As Exception
            End Try

        Catch ex As Exception

        End Try
    End Sub
    Private Sub RunTimeDisplay3()
        Try
            If MesswertAnzeige3 Is Nothing Then
                Exit Sub
            End If
            Try
                MesswertAnzeige3.K2 = Impedanz.Titel2
                MesswertAnzeige3.Value = Impedanz.Laenge
            Catch ex As Exception
            End Try

        Catch ex As Exception

        End Try
    End Sub
    Sub OnValueChanged()
        RunTimeDisplay()
        RunTimeDisplay2()
        RunTimeDisplay3()
    End Sub

    Private Sub Me_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        ' The refreshes are skipped in design mode. At run time they fill any display that was
        ' assigned after Init ran.
        If Not DesignerProperties.GetIsInDesignMode(Me) Then
            RunTimeDisplay()
            RunTimeDisplay2()
            RunTimeDisplay3()
            End If
    End Sub
End Class
