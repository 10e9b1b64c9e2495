' Stores StrokeBrush in the base dependency property, then uses it for the outlines of Line1 and
' Ellipse1 and for Text1's text.
Imports System.Windows.Media

Public Class Element_U_h
    Inherits Schaltelement

    Public Overrides Property StrokeBrush As Brush
        Get
            Return MyBase.StrokeBrush
        End Get
        Set(ByVal value As Brush)
            MyBase.StrokeBrush = value
            Line1.Stroke = value
            Ellipse1.Stroke = value
            Text1.Foreground = value
        End Set
    End Property

End Class
