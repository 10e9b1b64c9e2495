' Holds the values for a measurement label as dependency properties on a ContentControl: K1, K2,
' an operator text, a master unit, a power text, two font sizes, a unit width and three margins.
' The constructor sets DefaultStyleKey to the class's own type, so WPF looks up the default style
' keyed by MesswertLabel, and that style's template does all the drawing. Nothing in this class
' reads the properties itself. Each CLR property only wraps GetValue and SetValue, so values can
' also come from bindings or styles.
Imports System
Imports System.Windows
Imports System.Windows.Controls

Public Class MesswertLabel
    Inherits ContentControl


    ''' <summary>
    ''' K1 and K2 default to their own names, while the operator, unit and power texts start empty.
    ''' </summary>
    Public Shared K1Property As DependencyProperty = DependencyProperty.Register("K1", GetType(String), GetType(MesswertLabel), New PropertyMetadata("K1"))
    Public Shared K2Property As DependencyProperty = DependencyProperty.Register("K2", GetType(String), GetType(MesswertLabel), New PropertyMetadata("K2"))
    Public Shared OperatorTextProperty As DependencyProperty = DependencyProperty.Register("OperatorText", GetType(String), GetType(MesswertLabel), New PropertyMetadata(""))
    Public Shared MasterUnitProperty As DependencyProperty = DependencyProperty.Register("MasterUnit", GetType(String), GetType(MesswertLabel), New PropertyMetadata(""))
    Public Shared PowerTextProperty As DependencyProperty = DependencyProperty.Register("PowerText", GetType(String), GetType(MesswertLabel), New PropertyMetadata(""))
    ''' <summary>
    ''' The defaults are Double literals because the registered type is Double, and WPF rejects a
    ''' default value of another type at registration.
    ''' </summary>
    Public Shared FontSize1Property As DependencyProperty = DependencyProperty.Register("FontSize1", GetType(Double), GetType(MesswertLabel), New PropertyMetadata(12.0))
    Public Shared FontSize2Property As DependencyProperty = DependencyProperty.Register("FontSize2", GetType(Double), GetType(MesswertLabel), New PropertyMetadata(10.0))
    Public Shared UnitWidthProperty As DependencyProperty = DependencyProperty.Register("UnitWidth", GetType(Double), GetType(MesswertLabel), New PropertyMetadata(50.0))
    ''' <summary>
    ''' Margin defaults: the low text moves 4 px down, the high text 3 px up, and the operator gets
    ''' 5 px on its left and right.
    ''' </summary>
    Public Shared MarginLowProperty As DependencyProperty = DependencyProperty.Register("MarginLow", GetType(Thickness), GetType(MesswertLabel), New PropertyMetadata(New Thickness(0, 4, 0, 0)))
    Public Shared MarginHighProperty As DependencyProperty = DependencyProperty.Register("MarginHigh", GetType(Thickness), GetType(MesswertLabel), New PropertyMetadata(New Thickness(0, -3, 0, 0)))
    Public Shared MarginOperatorProperty As DependencyProperty = DependencyProperty.Register("MarginOperator", GetType(Thickness), GetType(MesswertLabel), New PropertyMetadata(New Thickness(5, 0, 5, 0)))
    Public Sub New()
        MyBase.New()
        ' Without this key, the control would fall back to the ContentControl style and show only
        ' its content.
        DefaultStyleKey = Me.GetType()
    End Sub

    Public Property K1() As String
        Get
            ' GetValue returns Object, so the String and Double getters rely on Visual Basic's
            ' implicit conversion.
            Return GetValue(K1Property)
        End Get
        Set(ByVal value As String)
            SetValue(K1Property, value)
        End Set
    End Property

    Public Property K2() As String
        Get
            Return GetValue(K2Property)
        End Get
        Set(ByVal value As String)
            SetValue(K2Property, value)
        End Set
    End Property

    Public Property OperatorText() As String
        Get
            Return GetValue(OperatorTextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(OperatorTextProperty, value)
        End Set
    End Property
    Public Property MasterUnit() As String
        Get
            Return GetValue(MasterUnitProperty)
        End Get
        Set(ByVal value As String)
            SetValue(MasterUnitProperty, value)
        End Set
    End Property
    Public Property PowerText() As String
        Get
            Return GetValue(PowerTextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(PowerTextProperty, value)
        End Set
    End Property
    Public Property UnitWidth() As Double
        Get
            Return GetValue(UnitWidthProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(UnitWidthProperty, value)
        End Set
    End Property

    Public Property FontSize1() As Double
        Get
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

    Public Property MarginLow() As Thickness
        Get
            ' If the stored value is Nothing, the getter returns an all-zero Thickness instead of
            ' converting Nothing.
            Dim _temp As Object = GetValue(MarginLowProperty)
            If _temp Is Nothing Then
                Return New Thickness()
            End If
            Return CType(_temp, Thickness)
        End Get
        Set(ByVal value As Thickness)
            SetValue(MarginLowProperty, value)
        End Set
    End Property

    Public Property MarginHigh() As Thickness
        Get
            Dim _temp As Object = GetValue(MarginHighProperty)
            If _temp Is Nothing Then
                Return New Thickness()
            End If
            Return CType(_temp, Thickness)
        End Get
        Set(ByVal value As Thickness)
            SetValue(MarginHighProperty, value)
        End Set
    End Property

    Public Property MarginOperator() As Thickness
        Get
            Dim _temp As Object = GetValue(MarginOperatorProperty)
            If _temp Is Nothing Then
                Return New Thickness()
            End If
            Return CType(_temp, Thickness)
        End Get
        Set(ByVal value As Thickness)
            SetValue(MarginOperatorProperty, value)
        End Set
    End Property
    Public Overrides Sub OnApplyTemplate()
        ' Only defers to the base class; no named template parts are looked up here.
        MyBase.OnApplyTemplate()
    End Sub

End Class
