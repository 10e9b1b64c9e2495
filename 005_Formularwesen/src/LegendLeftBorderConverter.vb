' Chooses the top-left border of a legend cell from two widths, drawing the left edge only when
' the border is clearly wider than its legend.
Imports System.Windows
Imports System.Windows.Data

Public Class LegendLeftBorderConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        If values.Length = 2 AndAlso TypeOf values(0) Is Double AndAlso TypeOf values(1) Is Double Then
            '0: ActualWidth, 1: Width der Legend
            Dim BorderWidth As Double = CType(values(0), Double)
            Dim _legendWidth As Double = CType(values(1), Double)
            ' Example: 100 against 97 exceeds 99, so the left edge is 0.5. 99 against 97 does not,
            ' so the left edge is 0.
            If BorderWidth > _legendWidth + 2 Then
                Return New Thickness(0.5, 0.5, 0.0, 0.0)
            Else
                Return New Thickness(0.0, 0.5, 0.0, 0.0)
            End If
        Else
            ' Any other input falls back to the full top-left border.
            Return New Thickness(0.5, 0.5, 0.0, 0.0)
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
