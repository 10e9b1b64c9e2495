''' <summary>
''' Shared formulas for resistor networks: series and parallel totals, current division between two
''' branches, and star-to-delta conversion. The constant 10,000,000 represents an open circuit;
''' series sums are capped at it, and the delta conversion returns it for the branch opposite a
''' shorted star leg.
''' </summary>
Public Class clsSchaltung

    ''' <summary>
    ''' Stands for "no connection". Any series total above this is reported as exactly this value.
    ''' </summary>
    Private Const UnterbruchWiderstand As Double = 10000000

    ''' <summary>
    ''' At least one value is required, because R(0) is read unconditionally. Example: 4,000,000 and
    ''' 8,000,000 sum to 12,000,000 and are capped at 10,000,000.
    ''' </summary>
    Public Shared Function Reihe(ByVal ParamArray R() As Double) As Double
        Dim R_Total As Double = R(0)
        For i As Integer = 1 To UBound(R)
            R_Total += R(i)
        Next
        If R_Total > UnterbruchWiderstand Then Return UnterbruchWiderstand Else Return R_Total
    End Function
    ''' <summary>
    ''' Each branch gets a share of Iges inversely proportional to its own resistance. Example: Iges
    ''' 3, R1 1, R2 2 gives I1 2 and I2 1. If both are zero or negative, the current is split evenly
    ''' to avoid dividing by zero.
    ''' </summary>
    Public Shared Sub Stromteilung(ByVal Iges As Double, ByVal R1 As Double, ByVal R2 As Double, _
                                   ByRef I1 As Double, ByRef I2 As Double)

        If R1 <= 0 AndAlso R2 <= 0 Then
            I1 = Iges / 2
            I2 = Iges / 2
        Else
            I1 = R2 / (R1 + R2) * Iges
            I2 = R1 / (R1 + R2) * Iges
        End If
    End Sub

    ''' <summary>
    ''' Folds the values pairwise as product over sum. Example: 6 and 3 give 2, then 2 with another
    ''' 2 gives 1. A single value is returned as is, and two zeros in a row produce 0/0, which is
    ''' NaN.
    ''' </summary>
    Public Shared Function Parallel(ByVal ParamArray R() As Double) As Double
        Dim R_Total As Double = R(0)
        For i As Integer = 1 To UBound(R)
            R_Total = R_Total * R(i) / (R_Total + R(i))
        Next
        Return R_Total
    End Function

    ''' <summary>
    ''' Each zero leg is treated as a short before the general formula runs, because that formula
    ''' divides by each leg. With several zeros, R1 is tested first, then R2, then R3.
    ''' </summary>
    Public Shared Sub Dreieck(ByVal R1 As Double, ByVal R2 As Double, ByVal R3 As Double, _
                              ByRef R12 As Double, ByRef R23 As Double, ByRef R31 As Double)

        'Stern zu Dreieck (Es werden auch Kurzschlüsse berücksichtigt)
        'R1=N-1; R2=N-2; R3=N-3
        If R1 = 0 Then
            If R2 = 0 AndAlso R3 = 0 Then
                'Kurzschluss
                R12 = 0 : R23 = 0 : R31 = 0
            Else
                'R1 kurzgeschlossen
                R12 = R2 : R23 = UnterbruchWiderstand : R31 = R3
            End If
        ElseIf R2 = 0 Then
            'R2 kurzgeschlossen
            R12 = R1 : R23 = R3 : R31 = UnterbruchWiderstand
        ElseIf R3 = 0 Then
            'R3 kurzgeschlossen
            R12 = UnterbruchWiderstand : R23 = R2 : R31 = R1
        Else
            'Widerstände vorhanden
            R12 = R1 + R2 + R1 * R2 / R3
            ' General case example: R1 = R2 = R3 = 10 gives each delta branch 10 + 10 + 100/10 =
            ' 30.
            R23 = R2 + R3 + R2 * R3 / R1
            R31 = R3 + R1 + R3 * R1 / R2
        End If
    End Sub

End Class
