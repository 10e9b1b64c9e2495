' Holds a numeric range from Minimum to Maximum together with a SolidColorBrush. The parameterless
' constructor sets 0 to 10 and a red brush, and the other constructor takes all three values as
' given.
Imports System.Windows.Media

Public Class Messbereich
    Public Sub New()
        MyBase.New()
        Minimum = 0
        Maximum = 10
        Color = New SolidColorBrush(Colors.Red)
    End Sub
    Public Sub New(ByVal _min As Double, ByVal _max As Double, ByVal _color As SolidColorBrush)
        Minimum = _min
        Maximum = _max
        Color = _color
    End Sub

    Public Property Minimum As Double
    Public Property Maximum As Double
    Public Property Color As SolidColorBrush
End Class
