' Keeps the outlines of Rect1 and Line1 in the colour set through StrokeBrush, and stores that
' brush first in the base dependency property.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class Element_R_v
    Inherits Schaltelement

    Public Overrides Property StrokeBrush As Brush
        Get
            Return MyBase.StrokeBrush
        End Get
        Set(ByVal value As Brush)
            MyBase.StrokeBrush = value
            Rect1.Stroke = value
            Line1.Stroke = value
        End Set
    End Property

End Class
