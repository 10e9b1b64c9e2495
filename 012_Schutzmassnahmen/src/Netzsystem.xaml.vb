' Shows the network system type (TN, TT or IT) of a clsNetzsystem model and lets a click cycle
' through the types. Init stores the model and three image buttons, syncs once, and subscribes to
' the model's ValueChanged. RuntimeDisplay copies the model type into the NetzsystemTyp dependency
' property, whose setter refreshes the label, and marks the matching button. A click changes only
' the model, and the control refreshes through OnValueChanged when the model raises that event.
Imports System.Windows

Public Class Netzsystem

    Private _Netzsystem As clsNetzsystem
    Private TN_Button As WPFControls.ImageButton
    Private TT_Button As WPFControls.ImageButton
    Private IT_Button As WPFControls.ImageButton

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' No change callback is registered, so only the CLR setter calls Display. Values written by
    ''' XAML or a binding do not refresh the label at runtime.
    ''' </summary>
    Public Shared NetzsystemTypProperty As DependencyProperty = DependencyProperty.Register("NetzsystemTyp", _
                                                                            GetType(clsNetzsystem.enumTyp), GetType(Netzsystem), _
                                                                            New PropertyMetadata(clsNetzsystem.enumTyp.TN))
    Public Property NetzsystemTyp() As clsNetzsystem.enumTyp
        Get
            Return GetValue(NetzsystemTypProperty)
        End Get
        Set(ByVal value As clsNetzsystem.enumTyp)
            SetValue(NetzsystemTypProperty, value)
            Display()
        End Set
    End Property

    Public Sub Init(ByVal Netzsystem As clsNetzsystem, ByVal TN_Button As WPFControls.ImageButton, ByVal TT_Button As WPFControls.ImageButton, ByVal IT_Button As WPFControls.ImageButton)
        Me.TT_Button = TT_Button
        Me.TN_Button = TN_Button
        Me.IT_Button = IT_Button
        _Netzsystem = Netzsystem
        RuntimeDisplay()
        AddHandler Netzsystem.ValueChanged, AddressOf OnValueChanged
    End Sub

    Private Sub RuntimeDisplay()
        NetzsystemTyp = _Netzsystem.Typ
        ' The buttons are checked through TN_Button alone, since Init assigns all three together.
        If TN_Button IsNot Nothing Then
            ' Exactly one button ends up selected; for type TT only TT_Button has IsSelected set
            ' to True.
            TN_Button.IsSelected = (NetzsystemTyp = clsNetzsystem.enumTyp.TN)
            TT_Button.IsSelected = (NetzsystemTyp = clsNetzsystem.enumTyp.TT)
            IT_Button.IsSelected = (NetzsystemTyp = clsNetzsystem.enumTyp.IT)
        End If
    End Sub

    Private Sub Display()
        Try
            Bezeichnung.K1 = InstromKernel.Anwendung.Resources.Text("System")
            ' The leading space separates the value from the label text; type IT gives " IT".
            Bezeichnung.Wert = " " + NetzsystemTyp.ToString
        Catch ex As Exception

        End Try

    End Sub

    Private Sub OnValueChanged()
        RuntimeDisplay()
        ' Asks the shared network page to arrange its children again, so the layout reflects the
        ' new type.
        clsMain.NetzBildPage.InvalidateArrange()
    End Sub

    Private Sub Netzsystem_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles MyBase.MouseLeftButtonDown
        ' Advances in a fixed cycle: TN becomes TT, TT becomes IT, and IT becomes TN again.
        Select Case _Netzsystem.Typ
            Case clsNetzsystem.enumTyp.TN
                _Netzsystem.Typ = clsNetzsystem.enumTyp.TT
            Case clsNetzsystem.enumTyp.TT
                _Netzsystem.Typ = clsNetzsystem.enumTyp.IT
            Case clsNetzsystem.enumTyp.IT
                _Netzsystem.Typ = clsNetzsystem.enumTyp.TN

        End Select
    End Sub

#Region "Designer LayoutUpdated und Loaded"

    Private Sub Me_LayoutUpdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LayoutUpdated
        ' In the designer no model is attached, so only the label is drawn, using the property's
        ' value.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub

    Private Sub Me_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' At runtime the model's type is pulled again once the control is loaded.
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            RuntimeDisplay()
        End If
    End Sub
#End Region

End Class
