' Converts a numeric binding source into display text via clsTools.FormatSignifikant, and parses
' edited text back into a Double.
Imports System.Globalization
Imports System.Windows.Data
Imports SyviNor

<ValueConversion(GetType(Boolean), GetType(String))>
Public Class DezimalZahlConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type,
            ByVal parameter As Object, ByVal culture As CultureInfo) As Object _
            Implements IValueConverter.Convert
        ' CDbl turns Nothing into 0.
        Return clsTools.FormatSignifikant(CDbl(value), 4, 1.0E-20)
    End Function


    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type,
            ByVal parameter As Object, ByVal culture As CultureInfo) As Object _
            Implements IValueConverter.ConvertBack

        ' Double.Parse uses the thread's current culture rather than the culture argument, and
        ' throws on text it cannot parse.
        Return Double.Parse(CStr(value))

    End Function
End Class
