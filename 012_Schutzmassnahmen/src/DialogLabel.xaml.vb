' Shows a labelled value built from five text elements (K1, K2, operator, value, unit), and keeps
' each one's text in a registered dependency property as well. Each setter writes its dependency
' property first and then its text element, while each getter reads only the dependency property.
' The LayoutUpdated handler copies all five dependency values back into the text elements on every
' layout pass. This way, values that reach the property system without going through the setters
' still appear on screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports WPFControls

Public Class DialogLabel
    ''' <summary>
    ''' The defaults are empty for value, operator and unit, the literal names for K1 and K2, and 75
    ''' for the relative font size.
    ''' </summary>
    Public Shared WertProperty As DependencyProperty = DependencyProperty.Register("Wert", GetType(String), GetType(DialogLabel), New PropertyMetadata(""))
    Public Shared K1Property As DependencyProperty = DependencyProperty.Register("K1", GetType(String), GetType(DialogLabel), New PropertyMetadata("K1"))
    Public Shared K2Property As DependencyProperty = DependencyProperty.Register("K2", GetType(String), GetType(DialogLabel), New PropertyMetadata("K2"))
    Public Shared OperatorProperty As DependencyProperty = DependencyProperty.Register("Operator", GetType(String), GetType(DialogLabel), New PropertyMetadata(""))
    Public Shared EinheitProperty As DependencyProperty = DependencyProperty.Register("Einheit", GetType(String), GetType(DialogLabel), New PropertyMetadata(""))
    ''' <summary>
    ''' Nothing in this class reads RelativeFontSize; unlike the text properties, it updates no
    ''' element.
    ''' </summary>
    Public Shared RelativeFontSizeProperty As DependencyProperty = DependencyProperty.Register("RelativeFontSize", GetType(Integer), GetType(DialogLabel), New PropertyMetadata(75))

    ''' <summary>
    ''' This property sets only the inner grid's width, not the control's own Width.
    ''' </summary>
    Public Property Width As Double
        Set(value As Double)
            LabelGrid.Width = value
        End Set
        Get
            Return LabelGrid.Width
        End Get
    End Property
    ''' <summary>
    ''' Eingabeeinheit
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Wert As String
        Set(value As String)
            ' The dependency value is what the getter and the LayoutUpdated handler read. Writing
            ' the text element too shows the value at once, without waiting for a layout pass.
            SetValue(WertProperty, value)
            txtWert.Text = value
        End Set
        Get
            Return CStr(GetValue(WertProperty))
        End Get
    End Property
    ''' <summary>
    ''' Kontakt oder Kontakt1
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property K1 As String
        Set(value As String)
            SetValue(K1Property, value)
            txtK1.Text = value
        End Set
        Get
            Return CStr(GetValue(K1Property))
        End Get
    End Property
    ''' <summary>
    ''' Kontakt2
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property K2 As String
        Set(value As String)
            SetValue(K2Property, value)
            txtK2.Text = value
        End Set
        Get
            Return CStr(GetValue(K2Property))
        End Get
    End Property
    ''' <summary>
    ''' The property is registered as Operator while the CLR name is Operatortext. Setting Operator
    ''' through the property system therefore skips this setter and reaches the display only through
    ''' the LayoutUpdated copy.
    ''' </summary>
    Public Property Operatortext As String
        Set(value As String)
            SetValue(OperatorProperty, value)
            txtOperator.Text = value
        End Set
        Get
            Return CStr(GetValue(OperatorProperty))
        End Get
    End Property
    ''' <summary>
    ''' Eingabeeinheit
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Einheit As String
        Set(value As String)
            SetValue(EinheitProperty, value)
            txtEinheit.Text = value
        End Set
        Get
            Return CStr(GetValue(EinheitProperty))
        End Get
    End Property


    Public Property RelativeFontSize As Integer
        Set(value As Integer)
            SetValue(RelativeFontSizeProperty, value)

        End Set
        Get
            Return CInt(GetValue(RelativeFontSizeProperty))
        End Get
    End Property

    ''' <summary>
    ''' Re-syncs every text element from its dependency property after each layout pass.
    ''' </summary>
    Private Sub Me_LayoutUpdated(sender As Object, e As EventArgs) Handles Me.LayoutUpdated
        txtK2.Text = K2
        txtK1.Text = K1
        txtWert.Text = Wert
        txtOperator.Text = Operatortext
        txtEinheit.Text = Einheit

    End Sub

End Class
