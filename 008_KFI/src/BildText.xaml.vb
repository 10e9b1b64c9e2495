' A display element that shows three strings (Wert, K1, K2) in the named text elements txtWert,
' txtK1 and txtK2, with two font sizes held as dependency properties. Each string setter stores
' the value in its dependency property and copies it straight into the matching text element. WPF
' bindings and styles call SetValue directly and never run these setters, so the LayoutUpdated
' handler copies all three values again after every layout pass to keep the text elements in step.
Imports System.Windows

Partial Public Class BildText

#Region " Declarations "

    ''' <summary>
    ''' Registered with an empty-string default, so Wert reads back as "" until something assigns
    ''' it.
    ''' </summary>
    Public Shared WertProperty As DependencyProperty = DependencyProperty.Register("Wert", GetType(String), GetType(BildText), _
                                                                           New PropertyMetadata(""))

    Public Shared K1Property As DependencyProperty = DependencyProperty.Register("K1", GetType(String), GetType(BildText), _
                                                                          New PropertyMetadata(""))

    Public Shared K2Property As DependencyProperty = DependencyProperty.Register("K2", GetType(String), GetType(BildText), _
                                                                            New PropertyMetadata(""))

    ''' <summary>
    ''' FontSize1 defaults to 12.0 and FontSize2 to 10.0; the code here never reads either value
    ''' itself.
    ''' </summary>
    Public Shared FontSize1Property As DependencyProperty = DependencyProperty.Register("FontSize1", GetType(Double), GetType(BildText), _
                                                              New PropertyMetadata(12.0))

    Public Shared FontSize2Property As DependencyProperty = DependencyProperty.Register("FontSize2", GetType(Double), GetType(BildText), _
                                                           New PropertyMetadata(10.0))

#End Region

#Region " Properties "

    Public Property FontSize1() As Double
        Get
            ' GetValue returns Object, and the getter relies on implicit conversion to Double.
            Return GetValue(FontSize1Property)
        End Get
        Set(ByVal value As Double)
            SetValue(FontSize1Property, value)
        End Set
    End Property

    Public Property FontSize2() As Double
        Get
            Return GetValue(FontSize2Property)
        End Get
        Set(ByVal value As Double)
            SetValue(FontSize2Property, value)
        End Set
    End Property

    Public Property Wert() As String
        Get
            Return CStr(GetValue(WertProperty))
        End Get
        Set(ByVal Value As String)
            SetValue(WertProperty, Value)
            ' The text element is written here as well as the dependency property, so an
            ' assignment made through this setter shows at once, without waiting for a layout
            ' pass.
            txtWert.Text = Value
        End Set
    End Property
    Public Property K1() As String
        Get
            Return CStr(GetValue(K1Property))
        End Get
        Set(ByVal Value As String)
            SetValue(K1Property, Value)
            txtK1.Text = Value
        End Set
    End Property
    Public Property K2() As String
        Get
            Return CStr(GetValue(K2Property))
        End Get
        Set(ByVal Value As String)
            SetValue(K2Property, Value)
            txtK2.Text = Value
        End Set
    End Property

#End Region

    Public Sub New()

        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie alle Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.

    End Sub

    ''' <summary>
    ''' LayoutUpdated fires after each layout pass of the element tree, so this re-copy runs often.
    ''' It is the only path that moves values set through bindings or SetValue into the text
    ''' elements. Keep it cheap: writing Text with a changed value can trigger another layout pass.
    ''' </summary>
    Private Sub Me_LayoutUpdated(sender As Object, e As EventArgs) Handles Me.LayoutUpdated
        'Die im Text gebunden werte müssen nochmals aktualisiert werden(Weiss noch nicht warum)
        txtK2.Text = K2
        txtK1.Text = K1
        txtWert.Text = Wert
    End Sub
End Class
