' Maps a Boolean to Visible or Collapsed for WPF bindings and back again. Any non-Nothing
' ConverterParameter inverts the mapping in both directions, whatever its value, so even a
' parameter of "False" inverts.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Konvertiert einen Boolean in Visible/Collapsed.
''' Ist parameter ungleich Nothing, wird der Wert vor der Konvertierung invertiert.
''' </summary>
<ValueConversion(GetType(Boolean), GetType(Visibility))> _
Public Class BoolToVisibilityConverter
    Implements IValueConverter

#Region "Methoden"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Input that is not a Boolean, Nothing included, shows the element rather than hiding it.
        If (Not (TypeOf (value) Is Boolean)) Then Return Visibility.Visible

        Dim flag As Boolean = DirectCast(value, Boolean)

        ' With a parameter present, True gives Collapsed and False gives Visible.
        If Not IsNothing(parameter) Then flag = Not flag

        If flag Then
            Return Visibility.Visible
        Else
            Return Visibility.Collapsed
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Input that is not a Visibility yields True. Hidden counts as not Visible, so it converts
        ' back to False, or to True when inverted.
        If Not TypeOf (value) Is Visibility Then Return True

        Dim Visibil As Visibility = DirectCast(value, Visibility)

        If Not IsNothing(parameter) Then
            If Visibil = Visibility.Visible Then
                Visibil = Visibility.Collapsed
            Else
                Visibil = Visibility.Visible
            End If
        End If
        If Visibil = Visibility.Visible Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region
End Class
