''' <summary>
''' Shows the rated current IBemessung of a clsSicherung in an optional bound measurement display.
''' Init stores the model, displays its value once, then subscribes to ValueChanged, so each change
''' reruns RuntimeDisplay; Loaded repeats the display at runtime. Assigning MesswertAnzeige links
''' its MouseFrame and this control's myMouseFrame to each other in both directions. When no display
''' is assigned, RuntimeDisplay does nothing. Any exception while writing the value is caught and
''' ignored.
''' </summary>
Public Class NHSicherung

    Private _Sicherung As clsSicherung


    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    Public Property MesswertAnzeige As KFI.GebundenerMesswert
        Get
            Return _MesswertAnzeige
        End Get
        Set(ByVal value As KFI.GebundenerMesswert)
            _MesswertAnzeige = value
            If value IsNot Nothing Then
                value.MouseFrame.LinkedMouseFrame = myMouseFrame
                myMouseFrame.LinkedMouseFrame = value.MouseFrame
            End If
        End Set
    End Property
    Dim _MesswertAnzeige As KFI.GebundenerMesswert

    Public Sub Init(ByVal NHSicherung As clsSicherung)
        _Sicherung = NHSicherung
        RuntimeDisplay()
        AddHandler NHSicherung.ValueChanged, AddressOf OnValueChanged
    End Sub

    Public Sub RuntimeDisplay()
        Try

            If MesswertAnzeige IsNot Nothing Then
                Try
                    MesswertAnzeige.Value = _Sicherung.IBemessung
                Catch ex As Exception

                End Try

            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Sub OnValueChanged()
        RuntimeDisplay()
    End Sub

#Region "Designer LayoutUpdated und Loaded"

    Private Sub Me_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            RuntimeDisplay()
        End If
    End Sub
#End Region

End Class
