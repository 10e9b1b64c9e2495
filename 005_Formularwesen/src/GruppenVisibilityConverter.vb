''' <summary>
''' Maps any bound value to Visible and Nothing to Collapsed, so a group element is hidden while its
''' source is empty.
''' </summary>
Public Class GruppenVisibilityConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Windows.Visibility.Collapsed
        End If
        Return Windows.Visibility.Visible
    End Function

    ''' <summary>
    ''' This is a one-way conversion, so a value written back from the target becomes Nothing.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
