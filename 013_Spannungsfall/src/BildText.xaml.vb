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
            ' txtWert is bound to the dependency property, so a value set in XAML shows as well.
            Return GetValue(WertProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(WertProperty, value)
            txtWert.Text = value
        End Set
    End Property
    ''' <summary>
    ''' K1 and K2 follow the same rule as Wert: their TextBlocks are bound to them.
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
