


' Classifies a body current Ip with its exposure time T into zones 0 to 4, and gives the current
' range of a zone for a given time. The borders between zones 2 and 3 and between zones 3 and 4
' are curves in the log-log time-current plane. CalcZeitBereich2 and CalcZeitBereich3 give the
' border time for a current, and CalcIBereich2 and CalcIBereich3 invert them to give the border
' current for a time. The four shared brushes are fill colours for zones 1 to 4.
#Region ""
Public Class clsWirkungsbereich
    Public Const Ip34_min As Double = 0.035
    Public Const Ip34_max As Double = 0.55
    Const t34_mit As Double = 0.45
    Const m34 As Double = 5

    Public Shared Bereich1_Brush As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 153, 255, 153))
    Public Shared Bereich2_Brush As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 255, 255, 0))
    Public Shared Bereich3_Brush As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 255, 153, 51))
    Public Shared Bereich4_Brush As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 255, 102, 102))

    ''' <summary>
    ''' Fixed current limits are checked first, in order, so AnimationStromSchwelle overrides all
    ''' the others; only between 0.01 and 0.5 does the time pick the zone. T = -1, as Ausschaltzeit
    ''' returns for no switch-off, gives zone 3 below Ip34_min and zone 4 otherwise. For example, Ip
    ''' 0.05 and T 0.04 give zone 2 (border time about 0.116), while Ip 0.3 and T 0.04 give zone 3
    ''' (not below 0.2, border-3 time about 0.258).
    ''' </summary>
    Public Shared Function GetBereich(AnimationStromSchwelle As Double, Ip As Double, T As Double) As Integer
        Dim Bereich As Integer
        If (Ip < AnimationStromSchwelle) Then
            Bereich = 0
        ElseIf (Ip < 0.0005) Then
            Bereich = 1
        ElseIf (Ip < 0.01) Then
            Bereich = 2
        ElseIf (Ip > 0.5) Then
            Bereich = 4
        Else
            If T <> -1 Then
                If Ip < 0.2 AndAlso CalcZeitBereich2(Ip) >= T Then
                    Bereich = 2
                ElseIf CalcZeitBereich3(Ip) >= T Then
                    Bereich = 3
                Else
                    Bereich = 4
                End If
            Else
                If (Ip < Ip34_min) Then
                    Bereich = 3
                Else
                    Bereich = 4
                End If
            End If
        End If
        Return Bereich
    End Function

    ''' <summary>
    ''' Zone 0, or any other number, leaves Ipmin and Ipmax unchanged. For example, T 0.45 gives
    ''' zone 2 up to about 0.023 and zone 3 from there up to about 0.139.
    ''' </summary>
    Public Shared Sub GetI_Bereich(Bereich As Integer, T As Double, ByRef Ipmin As Double, ByRef Ipmax As Double)
        Select Case Bereich
            Case 1
                Ipmin = 0
                Ipmax = 0.0005
            Case 2
                Ipmin = 0.0005
                Ipmax = CalcIBereich2(T)
            Case 3
                Ipmin = CalcIBereich2(T)
                Ipmax = CalcIBereich3(T)
            Case 4
                Ipmin = CalcIBereich3(T)
                Ipmax = 5
        End Select
    End Sub

    ''' <summary>
    ''' A straight line in log-log through (0.01, 2) and (0.2, 0.01): the first Log10(0.01) in m is
    ''' the log of the end time, and xmin is the log of the start current. For example, Ip 0.05
    ''' gives about 0.116.
    ''' </summary>
    Private Shared Function CalcZeitBereich2(Ip As Double) As Double
        Dim xmin As Double = Math.Log10(0.01)
        Dim ymin As Double = Math.Log10(2)
        Dim xmax As Double = Math.Log10(0.2)
        Dim m As Double = (Math.Log10(0.01) - ymin) / (xmax - xmin)
        Dim q As Double = ymin - m * xmin
        Dim x As Double = m * Math.Log10(Ip) + q
        Return Math.Pow(10, x)
    End Function

    ''' <summary>
    ''' The inverse of CalcZeitBereich2, clamped to 0.2 at or below 0.01 and to 0.01 above 2.
    ''' </summary>
    Private Shared Function CalcIBereich2(T As Double) As Double
        If T <= 0.01 Then
            Return 0.2
        ElseIf T > 2 Then
            Return 0.01
        Else
            Dim xmin As Double = Math.Log10(0.01)
            Dim ymin As Double = Math.Log10(2)
            Dim xmax As Double = Math.Log10(0.2)
            Dim m As Double = (Math.Log10(0.01) - ymin) / (xmax - xmin)
            Dim q As Double = ymin - m * xmin
            Dim x As Double = (Math.Log10(T) - q) / m
            Return Math.Pow(10, x)
        End If
    End Function

    ''' <summary>
    ''' Maps log10(x) linearly so that Ip34_min gives pi/2, Ip34_max gives -pi/2, and their
    ''' geometric mean, about 0.139, gives zero; xt_invers undoes this mapping.
    ''' </summary>
    Private Shared Function xt(x As Double) As Double
        Dim xM As Double = (Math.Log10(Ip34_max) + Math.Log10(Ip34_min)) / 2
        Dim c As Double = (Math.Log10(Ip34_max) - Math.Log10(Ip34_min)) / 2
        Dim xN As Double = (Math.Log10(x) - xM) / c
        Return -xN * Math.PI / 2
    End Function

    Private Shared Function xt_invers(x As Double) As Double
        Dim xM As Double = (Math.Log10(Ip34_max) + Math.Log10(Ip34_min)) / 2
        Dim c As Double = (Math.Log10(Ip34_max) - Math.Log10(Ip34_min)) / 2
        Return Math.Pow(10, (xM - 2 * c * x / Math.PI))
    End Function

    ''' <summary>
    ''' Takes the log of the time relative to t34_mit and scales it by m34; yt_invers undoes this as
    ''' t34_mit times 10^(y/m34).
    ''' </summary>
    Private Shared Function yt(y As Double) As Double
        Dim yM As Double = (Math.Log10(t34_mit))
        Dim b As Double = (m34)
        Dim yN As Double = (Math.Log10(y) - yM) * b
        Return yN
    End Function

    Private Shared Function yt_invers(y As Double) As Double
        Dim yM As Double = (Math.Log10(t34_mit))
        Dim b As Double = (m34)
        Return (t34_mit * Math.Pow(10, y / m34))
    End Function

    ''' <summary>
    ''' The tangent of xt tends to plus infinity near Ip34_min and minus infinity near Ip34_max, so
    ''' the border time runs from very long down to near zero. At about 0.139 it equals t34_mit,
    ''' 0.45.
    ''' </summary>
    Private Shared Function CalcZeitBereich3(Ip As Double) As Double
        If Ip >= Ip34_min And Ip <= Ip34_max Then
            Return yt_invers(Math.Tan(xt(Ip)))
        ElseIf Ip > Ip34_max Then
            Return 0.01
        Else
            Return Double.PositiveInfinity
        End If
    End Function

    ''' <summary>
    ''' The inverse of CalcZeitBereich3 through Atan, clamped to Ip34_max below 0.01 and to Ip34_min
    ''' above 10. For example, T 0.45 gives about 0.139.
    ''' </summary>
    Private Shared Function CalcIBereich3(T As Double) As Double
        If T < 0.01 Then
            Return Ip34_max
        ElseIf T > 10 Then
            Return Ip34_min
        Else
            Return xt_invers(Math.Atan(yt(T)))
        End If
    End Function

End Class
#End Region
