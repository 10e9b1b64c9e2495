' Checks a text entry as a number within optional bounds and returns a localized message through
' the resources stored by InitResource. Call InitResource before TextPruefen.
Imports Querschnitte
Imports InstromKernel

Public Class clsEingaben

    Private Shared _Resourcen As clsResourcen

    Public Shared Sub InitResource(ByVal Resourcen As clsResourcen)
        _Resourcen = Resourcen
    End Sub

    ''' <summary>
    ''' A NaN bound disables that check. The defaults allow anything from 0 upward with no upper
    ''' limit.
    ''' </summary>
    Public Shared Function TextPruefen(ByVal Eingabe As String, ByRef Zahlenwert As Double, ByRef Meldung As String, Optional ByVal MinWert As Double = 0, Optional ByVal Maxwert As Double = Double.NaN) As Boolean
        Try
            If String.IsNullOrEmpty(Eingabe) Then
                Meldung = _Resourcen.Text("Fehlende Angaben")
                Return False
            Else
                ' CDbl follows the current culture. Text that is not a number throws and goes to
                ' the Catch.
                Zahlenwert = CDbl(Eingabe)
                ' A value out of range is clamped and still reported as False. For example, "-5"
                ' with the defaults gives Zahlenwert 0, and "300" with Maxwert 250 gives 250.
                If Not Double.IsNaN(MinWert) AndAlso Zahlenwert < MinWert Then
                    Zahlenwert = MinWert
                    Meldung = _Resourcen.Text("Wert kann nicht kleiner als {0} sein!", CStr(MinWert))
                    Return False
                ElseIf Not Double.IsNaN(Maxwert) AndAlso Zahlenwert > Maxwert Then
                    Meldung = _Resourcen.Text("Wert kann nicht größer als {0} sein!", CStr(Maxwert))
                    Zahlenwert = Maxwert
                    Return False
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            ' This message is fixed text and does not come from the resources.
            Meldung = "Ungültige Angaben"
            Return False
        End Try
    End Function

End Class
