' Turns a Boolean binding value into a Visibility and keeps the layout slot when the element is
' hidden.
Imports System.Windows
Imports System.Windows.Data


<ValueConversion(GetType(Boolean), GetType(Visibility))> _
Public Class VisibilityConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If CBool(value) Then
            Return Visibility.Visible
        Else
            ' Returns Hidden rather than Collapsed, so the element still takes up its space. CBool
            ' throws for values it cannot convert.
            Return Visibility.Hidden
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
