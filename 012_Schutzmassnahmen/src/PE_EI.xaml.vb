''' <summary>
''' Shows the interruption state of a clsUnterbrecher and toggles it on click. Init stores the
''' model, displays it, and subscribes to ValueChanged. RunTimeDisplay copies the model flag into
''' Unterbrochen, which is kept in the inner element myUnterbrecher and redraws. Display makes
''' unterbrochenCanvas fully opaque when interrupted and verbundenCanvas when connected, and hides
''' the other canvas. A left click inverts the model flag and redraws at once. In the designer it
''' redraws on every layout pass; at runtime it syncs again on Loaded.
''' </summary>
Public Class PE_EI


   
    Private Unterbrecher As clsUnterbrecher

    Public Property Unterbrochen As Boolean
        Get
            Return myUnterbrecher.Unterbrochen
        End Get
        Set(ByVal value As Boolean)
            myUnterbrecher.Unterbrochen = value
            Display()
        End Set
    End Property


    Public Sub Init(ByVal Unterbrecher As clsUnterbrecher)
        Me.Unterbrecher = Unterbrecher
        RunTimeDisplay()
        AddHandler Unterbrecher.ValueChanged, AddressOf OnValueChanged
    End Sub

    Private Sub RunTimeDisplay()
        Unterbrochen = Unterbrecher.unterbrochen
        Display()
    End Sub


    Private Sub Display()
        Try
            If Unterbrochen Then
                verbundenCanvas.Opacity = 0
                unterbrochenCanvas.Opacity = 1
            Else
                verbundenCanvas.Opacity = 1
                unterbrochenCanvas.Opacity = 0
            End If
        Catch ex As Exception

        End Try
       
    End Sub

    Private Sub Unterbrecher_Schalter_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles MyBase.MouseLeftButtonDown
        ' Schalten
        Unterbrecher.unterbrochen = Not Unterbrecher.unterbrochen
        RunTimeDisplay()
    End Sub

    Public Sub OnValueChanged()
        RunTimeDisplay()
    End Sub


#Region "Designer LayoutUpdated und Loaded"
    Private Sub Me_LayoutUpdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LayoutUpdated
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub

    Private Sub Me_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            RunTimeDisplay()
        End If
    End Sub
#End Region

End Class
