' Maps the Formulare.Ausrichtung enum to and from its member names for WPF bindings, and supplies
' the names a combo box can offer. Convert and ConvertBack of the first class undo each other as
' long as the text is an exact member name.
Imports System.Windows.Data

<ValueConversion(GetType(Integer), GetType(String))> _
Public Class AusrichtungValueConverter
    Implements IValueConverter


    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, _
       ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        ' Relies on late-bound conversion of the boxed value to the enum. ToString then gives the
        ' member name, or the plain number if no member has that value.
        Dim _ausrichtung As Formulare.Ausrichtung = value
        Return _ausrichtung.ToString()
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, _
       ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim _ausrichtung As New Formulare.Ausrichtung
        ' Enum.Parse is case-sensitive here and throws for text that is neither a member name nor
        ' a number.
        _ausrichtung = CType([Enum].Parse(_ausrichtung.GetType, value), Formulare.Ausrichtung)
        Return _ausrichtung
    End Function
End Class

'conv zwischen Combo-Bezeichnung und ...
Public Class AusrichtungProviderValues
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, _
       ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        Dim result As List(Of String) = New List(Of String)

        'Parameter selbst sind ja die Namen
        Dim InclusiveValueNames() As String = [Enum].GetNames(GetType(Formulare.Ausrichtung))

        For Each InclusiveValueName As String In InclusiveValueNames
            ' The comparison ignores case, so a member named auto in any casing is left out of the
            ' offered names.
            If InclusiveValueName.ToLower <> "auto" Then
                result.Add(InclusiveValueName)
            End If
        Next

        Return result

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, _
       ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
