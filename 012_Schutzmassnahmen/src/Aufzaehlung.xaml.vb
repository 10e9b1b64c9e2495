' Exposes the marker text, the entry text, the root background and a shared font size of its XAML
' layout as plain properties. Each property forwards straight to its element, so the class keeps
' no state of its own.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports WPFControls

Public Class Aufzaehlung


    Public Property Aufzaehlungszeichen As String
        Set(value As String)
            txtAufzaehlungszeichen.Text = value
        End Set
        Get
            Return txtAufzaehlungszeichen.Text
        End Get
    End Property
    Public Property Text As String
        Get
            Return txtAufzaehlung.Text
        End Get
        Set(value As String)
            txtAufzaehlung.Text = value
        End Set
    End Property

    Public Property Background() As System.Windows.Media.Brush
        Get
            Return Me.LayoutRoot.Background
        End Get
        Set(ByVal value As System.Windows.Media.Brush)
            Me.LayoutRoot.Background = value
        End Set
    End Property
    Public Property FontSize As Double
        Set(value As Double)
            ' Setting the size applies it to both texts so they stay alike. Reading returns only
            ' the entry text's size, which can differ if either element is changed directly.
            txtAufzaehlung.FontSize = value
            txtAufzaehlungszeichen.FontSize = value
        End Set
        Get
            Return txtAufzaehlung.FontSize
        End Get
    End Property

End Class
