' Stores StrokeBrush in the base property, then paints Rect1 with it as both fill and outline,
' which makes it solid, and also Line1's outline.
Imports System.Windows.Media

Public Class Element_X_h
    Inherits Schaltelement

    Public Overrides Property StrokeBrush As Brush
        Get
            Return MyBase.StrokeBrush
        End Get
        Set(ByVal value As Brush)
            MyBase.StrokeBrush = value
            Rect1.Fill = value
            Rect1.Stroke = value
            Line1.Stroke = value
        End Set
    End Property


End Class
