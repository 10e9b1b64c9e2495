' Base control holding the StrokeBrush dependency property, whose wrapper the Element classes
' override to repaint their own shapes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class Schaltelement
    Inherits UserControl

#Region "Deklarationen"

    ''' <summary>
    ''' Defaults to black, and that one default brush object is shared by every control that never
    ''' sets StrokeBrush.
    ''' </summary>
    Public Shared StrokeBrushProperty As DependencyProperty = DependencyProperty.Register("StrokeBrush", GetType(Brush), GetType(Schaltelement), New PropertyMetadata(New SolidColorBrush(Colors.Black)))

#End Region

#Region "Public Properties"
    Public Overridable Property StrokeBrush As Brush
        Get
            Return GetValue(StrokeBrushProperty)
        End Get
        Set(ByVal value As Brush)
            SetValue(StrokeBrushProperty, value)
        End Set
    End Property
#End Region

End Class
