''' <summary>
''' Connects a motor symbol to a clsVerbraucher and to a GebundenerMesswert display. Assigning
''' MesswertAnzeige links the two mouse frames in both directions. Init stores the consumer, writes
''' its Titel2 into K2 and its Leistung into Value, then subscribes to ValueChanged so that each
''' change repeats that write. Loaded repeats the write once when not in the designer. Exceptions
''' during the write are swallowed, and nothing is written while no display is assigned, so set
''' MesswertAnzeige before Init.
''' </summary>
Public Class Motor

    Private Verbraucher As clsVerbraucher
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
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()


        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    Public Sub Init(Verbraucher As clsVerbraucher)
        Me.Verbraucher = Verbraucher
        Me.RunTimeDisplay()
        AddHandler Verbraucher.ValueChanged, AddressOf Me.OnValueChanged
    End Sub

    Private Sub RunTimeDisplay()
        Try
            If MesswertAnzeige IsNot Nothing Then
                Try
                    MesswertAnzeige.K2 = Verbraucher.Titel2
                    MesswertAnzeige.Value = Verbraucher.Leistung
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

    Private Sub Me_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then RunTimeDisplay()
    End Sub
End Class
