''' <summary>
''' Connects a fuse symbol to a clsSicherung and to up to two GebundenerMesswert displays.
''' MesswertAnzeige links to this symbol's first frame slot and MesswertAnzeige2 to its second,
''' while each display links back through its own first slot. Init stores the fuse, fills both
''' displays once and subscribes to ValueChanged so that each change refreshes them. The first
''' display shows IBemessung and the second shows IBemessung times 230; for example, 16 becomes
''' 3680. Displays that are not yet assigned are skipped and exceptions are swallowed, so assign
''' them before Init.
''' </summary>
Public Class NH2

    Private Sicherung As clsSicherung

    Private _MesswertAnzeige As GebundenerMesswert
    Public Property MesswertAnzeige As GebundenerMesswert
        Set(value As GebundenerMesswert)
            _MesswertAnzeige = value
            If value IsNot Nothing Then
                value.MouseFrame.LinkedMouseFrame = myMouseFrame
                myMouseFrame.LinkedMouseFrame = (value).MouseFrame
            End If
        End Set
        Get
            Return _MesswertAnzeige
        End Get
    End Property

    Private _MesswertAnzeige2 As GebundenerMesswert
    Public Property MesswertAnzeige2 As GebundenerMesswert
        Set(value As GebundenerMesswert)
            _MesswertAnzeige2 = value
            If value IsNot Nothing Then
                value.MouseFrame.LinkedMouseFrame = myMouseFrame
                myMouseFrame.LinkedMouseFrame2 = (value).MouseFrame
            End If
        End Set
        Get
            Return _MesswertAnzeige2
        End Get
    End Property

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
     End Sub

    Public Sub Init(NHSicherung As clsSicherung)
        Sicherung = NHSicherung
        Me.Display()
        Me.Display2()
        AddHandler NHSicherung.ValueChanged, AddressOf Me.OnValueChanged
    End Sub

    Public Sub Display()
        Try
            If MesswertAnzeige IsNot Nothing Then
                Try
                    MesswertAnzeige.Value = Sicherung.IBemessung
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Display2()
        Try
            If MesswertAnzeige2 IsNot Nothing Then
                Try
                    MesswertAnzeige2.Value = Sicherung.IBemessung * 230
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub OnValueChanged()
        Me.Display()
        Me.Display2()
    End Sub
End Class
