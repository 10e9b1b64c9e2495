' Provides page sizes and layout measures for forms in A1 to A4, upright or landscape, and a
' converter for group titles. SeitenMasse converts paper millimetres to 96-per-inch WPF units. The
' A4 factor functions divide by the A4 size to scale A4-designed layouts. AvailableDataGridHeight
' combines such a factor with heights that the shared constructor reads once from the form theme.
Imports System.Windows

Public Class Formulare
    Public Shared ReadOnly Property SeitenMasse(ByVal format As Formate, ByVal Ausrichtung As Ausrichtung) As Size
        Get
            Dim mm As Size
            Select Case format
                Case Formate.A1
                    mm = New Size(594, 841)
                Case Formate.A2
                    mm = New Size(420, 594)
                Case Formate.A3
                    mm = New Size(297, 420)
                Case Formate.A4
                    mm = New Size(210, 297)
            End Select
            If Ausrichtung = Formulare.Ausrichtung.hoch Then
                ' Converts millimetres to 96-per-inch units. A4 upright gives 210/25.4*96 ≈ 793.7
                ' by 297/25.4*96 ≈ 1122.5, and landscape swaps width and height.
                Return New Size(mm.Width / 25.4 * 96, mm.Height / 25.4 * 96)
            Else
                Return New Size(mm.Height / 25.4 * 96, mm.Width / 25.4 * 96)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Runs once before the first use of any shared member. Each theme entry must be stored as a
    ''' Double, or DirectCast throws.
    ''' </summary>
    Shared Sub New()
        Dim Theme As ResourceDictionary
        Theme = System.Windows.Application.LoadComponent(New Uri("/Formularwesen;component/ThemeFormulare.xaml", System.UriKind.Relative))
        DataGridRowHeaderHeight = DirectCast(Theme.Item("DataGridRowHeaderHeight"), Double)
        GroupHeaderHeight = DirectCast(Theme.Item("GroupHeaderHeight"), Double) + 0
        DataGridRowHeight = DirectCast(Theme.Item("DataGridRowHeight"), Double)
        EinspeiseInfoHeight = DirectCast(Theme.Item("EinspeiseInfoHeight"), Double)
        DataGridBorderWidth = 0

    End Sub
    Public Shared ReadOnly Property AvailableDataGridHeight(ByVal Format As Formate, ByVal Ausrichtung As Ausrichtung, einspeiseInfoSichtbar As Boolean) As Double
        Get
            Dim availibleHeight As Double = 0
            If Ausrichtung = Formulare.Ausrichtung.hoch Then
                ' Base heights are for A4 and scale with the format's height ratio. A3 upright
                ' gives 988.06 × 420/297 ≈ 1397.3 before the feed-in info and the header row are
                ' subtracted.
                availibleHeight = 988.06 * A4FormatFaktorHeight(Format, Formulare.Ausrichtung.hoch)
            Else
                availibleHeight = 634.24 * A4FormatFaktorHeight(Format, Formulare.Ausrichtung.quer)
            End If
            If einspeiseInfoSichtbar Then availibleHeight = availibleHeight - EinspeiseInfoHeight
            Return availibleHeight - DataGridBorderWidth - DataGridRowHeaderHeight
        End Get
    End Property
    Public Shared Function A4FormatFaktorHeight(ByVal Format As Formate, ByVal Ausrichtung As Ausrichtung) As Double
        ' This is the ratio of the format's height to A4's in the same orientation, so A4 yields 1
        ' and A2 landscape yields 420/210 = 2.
        Return Formulare.SeitenMasse(Format, Ausrichtung).Height / Formulare.SeitenMasse(Formate.A4, Ausrichtung).Height
    End Function
    Public Shared Function A4FormatFaktorWidth(ByVal Format As Formate, ByVal Ausrichtung As Ausrichtung) As Double
        Return Formulare.SeitenMasse(Format, Ausrichtung).Width / Formulare.SeitenMasse(Formate.A4, Ausrichtung).Width
    End Function
    Public Enum Formate As Integer
        A1 = 0
        A2 = 1
        A3 = 2
        A4 = 3
    End Enum
    Public Enum Ausrichtung As Integer
        hoch
        quer
    End Enum
    Public Shared Property DataGridBorderWidth As Double
    Public Shared Property GroupHeaderHeight As Double
    Public Shared Property DataGridRowHeight As Double
    Public Shared Property DataGridRowHeaderHeight As Double
    Public Shared Property EinspeiseInfoHeight As Double
End Class
Public Class GruppenTitelConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then Return Nothing
        ' Returns the text after the first '#', so "12#Haupt" becomes "Haupt" and "a#b#c" becomes
        ' "b#c". Text without '#' is passed on unchanged.
        If CStr(value).Contains("#") Then
            Return CStr(value).Substring(CStr(value).IndexOf("#") + 1)
        Else
            Return CStr(value)
        End If
    End Function
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Conversion is one-way, and writing back yields Nothing.
        Return Nothing
    End Function
End Class
