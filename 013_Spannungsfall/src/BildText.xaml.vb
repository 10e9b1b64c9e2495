Imports System.Windows
Imports System.Windows.Controls

Partial Class BildText
    Inherits UserControl

    Public Shared WertProperty As DependencyProperty = _
    DependencyProperty.Register("Wert", GetType(String), _
    GetType(BildText), New PropertyMetadata(""))
    Public Shared K1Property As DependencyProperty = _
    DependencyProperty.Register("K1", GetType(String), _
    GetType(BildText), New PropertyMetadata(""))
    Public Shared K2Property As DependencyProperty = _
    DependencyProperty.Register("K2", GetType(String), _
    GetType(BildText), New PropertyMetadata(""))

    Public Property Wert() As String
        Get
            ' Set Wert through this property so txtWert shows it; a value set only with SetValue
            ' updates the dependency property but leaves the TextBlock unchanged.
            Return GetValue(WertProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(WertProperty, value)
            txtWert.Text = value
        End Set
    End Property
    ''' <summary>
    ''' K1 and K2 follow the same rule as Wert: only this setter copies the value into its
    ''' TextBlock.
    ''' </summary>
    Public Property K1() As String
        Get
            Return GetValue(K1Property)
        End Get
        Set(ByVal value As String)
            Me.SetValue(K1Property, value)
            txtK1.Text = value
        End Set
    End Property
    Public Property K2() As String
        Get
            Return GetValue(K2Property)
        End Get
        Set(ByVal value As String)
            Me.SetValue(K2Property, value)
            txtK2.Text = value
        End Set
    End Property
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

End Class
