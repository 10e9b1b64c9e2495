''' <summary>
''' Stateless Shared helpers for decade rounding, cubic roots and angle normalization.
''' </summary>
Public Class clsMathe
    ''' <summary>
    ''' Ruft die nächste Zehnerpotenz nach dem Wert aus
    ''' </summary>
    ''' <param name="Wert"></param>
    ''' <returns></returns>
    ''' <remarks>10*I für Wert 10*I-0.1; 100*I für Wert 100*I-0.1</remarks>
    Public Shared Function Runden_10_max(ByVal Wert As Double) As Double
        If Wert > 0 Then
            ' Example: 35 gives 10^2 = 100; an exact power such as 100 returns itself.
            Return (10 ^ Math.Ceiling(Math.Log10(Wert)))
        ElseIf Wert < 0 Then
            ' VB applies ^ before unary minus, so this is -(10^n). For negatives Floor moves
            ' toward zero, e.g. -35 gives -10, the next power at or above Wert.
            Return (-10 ^ Math.Floor(Math.Log10(-Wert)))
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Ruft die nächste Zehnerpotenz vor dem Wert aus
    ''' </summary>
    ''' <param name="Wert"></param>
    ''' <returns></returns>
    ''' <remarks>1*I für Wert 1*I+0.1; 10*I für Wert 10*I+0.1; 0.1*I für Wert 0.1*I+0.01</remarks>
    Public Shared Function Runden_10_min(ByVal Wert As Double) As Double
        If Wert > 0 Then
            Return (10 ^ Math.Floor(Math.Log10(Wert)))
        ElseIf Wert < 0 Then
            ' Mirror of Runden_10_max: 35 gives 10, -35 gives -(10^2) = -100, the power at or
            ' below Wert.
            Return (-10 ^ Math.Ceiling(Math.Log10(-Wert)))
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Runden auf 2*I, 5*I, 10*I
    ''' </summary>
    ''' <param name="Wert"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Runden_2_5_10_max(ByVal Wert As Double, ByRef Mantisse As Integer) As Double
        Dim dblWert As Double

        ' Steps above the value, smallest first: 15 gives 20 (Mantisse 2), 35 gives 50 (5), 70
        ' gives 100 (1). Zero returns 0 with Mantisse 2.
        dblWert = Runden_10_max(Wert)
        If dblWert * 0.2 >= Wert Then
            Mantisse = 2
            Return dblWert * 0.2
        ElseIf dblWert * 0.5 >= Wert Then
            Mantisse = 5
            Return dblWert * 0.5
        Else
            Mantisse = 1
            Return dblWert
        End If
    End Function
    ''' <summary>
    ''' Runden auf 1*I, 2*I, 5*I
    ''' </summary>
    ''' <param name="Wert"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Runden_2_5_10_min(ByVal Wert As Double, ByRef Mantisse As Integer) As Double
        Dim dblWert As Double

        ' Steps below the value: 15 gives 10 (Mantisse 1), 35 gives 20 (2), 70 gives 50 (5). Zero
        ' returns 0 with Mantisse 5.
        dblWert = Runden_10_min(Wert)
        If Wert >= dblWert * 5 Then
            Mantisse = 5
            Return dblWert * 5
        ElseIf Wert >= dblWert * 2 Then
            Mantisse = 2
            Return dblWert * 2
        Else
            Mantisse = 1
            Return dblWert
        End If
    End Function

    ''' <summary>
    ''' Pegasusmethode zur Berechnung des Nullwertes einer kubischen Funktion (3. Ordnung)
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <param name="c"></param>
    ''' <param name="d"></param>
    ''' <param name="Y"></param>
    ''' <param name="x_max"></param>
    ''' <param name="X"></param>
    ''' <remarks></remarks>
    Public Shared Function PegasusMethode(ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double, ByVal Y As Double, ByVal x_max As Double, ByRef X As Double) As Boolean
        ' Solves a + b*x + c*x^2 + d*x^3 = Y on [0, x_max]; a is the constant term. Returns False
        ' with X = 0 when x_max is 0 or both ends lie on the same side of Y.
        Try
            If x_max = 0 Then
                X = 0
                Return False
            End If
            Dim x0 As Double = 0
            Dim x1 As Double = x_max
            Dim y0 As Double = a - Y
            Dim y1 As Double = a + x1 * (b + x1 * (c + x1 * d)) - Y

            ' An end whose residual is below 1e-15 times the other end's residual counts as the
            ' root.
            If Math.Abs(y1) < 1.0E-15 * Math.Abs(y0) Then
                X = x_max
                Return True
            ElseIf Math.Abs(y0) < 1.0E-15 * Math.Abs(y1) Then
                X = 0
                Return True
            ElseIf y0 * y1 > 0 Then
                X = 0
                Return False
            End If
            ' y0 and y1 keep opposite signs, so [x0, x1] always brackets the root. Iteration stops
            ' once the bracket is narrower than 1e-15, scaled by |x1| when |x1| exceeds 1.
            Do While (Math.Abs(x1 - x0) >= 1.0E-15 * Math.Max(1.0, Math.Abs(x1)))
                Dim X_neu As Double
                Dim y_neu As Double
                Dim m As Double = (y1 - y0) / (x1 - x0)
                X_neu = x1 - y1 / m
                y_neu = a + X_neu * (b + X_neu * (c + X_neu * d)) - Y
                If y_neu * y1 <= 0 Then
                    ' Sign changed between x1 and X_neu, so the old x1 becomes the far end of the
                    ' new bracket.
                    x0 = x1
                    x1 = X_neu
                    y0 = y1
                    y1 = y_neu
                Else
                    x1 = X_neu
                    ' Pegasus step: y1 and y_neu share a sign, so y1/(y1+y_neu) lies between 0 and
                    ' 1. It shrinks y0 without flipping it, so x0 is not held for many steps.
                    y0 = (y0 * y1) / (y1 + y_neu)
                    y1 = y_neu
                End If
            Loop
            ' Return whichever end has the smaller residual.
            If Math.Abs(y1) <= Math.Abs(y0) Then
                X = x1
            Else
                X = x0
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Berechnet den Winkel in Bereich 0 bis kleiner 2 * PI
    ''' </summary>
    ''' <param name="dblPhiRad"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function WinkelKontrolle(ByVal dblPhiRad As Double) As Double
        ' Mod keeps the dividend's sign, so negative angles come out in (-2*PI, 0] and are shifted
        ' up: -1 rad gives 2*PI - 1.
        dblPhiRad = dblPhiRad Mod (2 * Math.PI)
        If dblPhiRad < 0 Then
            dblPhiRad = 2 * Math.PI + dblPhiRad
        End If
        Return dblPhiRad
    End Function

    ''' <summary>
    ''' Vergleicht zwei Doubles auf Gleichheit
    ''' </summary>
    ''' <param name="d1"></param>
    ''' <param name="d2"></param>
    ''' <param name="eps"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DoubleEqual(d1 As Double, d2 As Double, Optional ByVal eps As Double = 0.00001) As Boolean
        ' Absolute tolerance with strict <. It is not scaled to the size of d1 and d2.
        Return Math.Abs(d1 - d2) < eps
    End Function
End Class
