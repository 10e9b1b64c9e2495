Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Shows a text of the user interface in the program's language (InstromKernel.Anwendung.Translate).
''' </summary>
Public Class RessourceConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return InstromKernel.Anwendung.Translate(CStr(value))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
