''' <summary>
''' Checks a text input as a number within optional bounds, returning a localized message and a
''' clamped value when it is out of range. InitResource must run first, because every message path
''' reads the shared _Resourcen.
''' </summary>
Public Class clsEingaben

    Private Shared _Resourcen As InstromKernel.clsResourcen

    Public Shared Sub InitResource(ByVal Resourcen As InstromKernel.clsResourcen)
        _Resourcen = Resourcen
    End Sub

    ''' <summary>
    ''' MinWert defaults to 0 and MaxWert to NaN; a NaN bound is not checked, so passing NaN
    ''' disables that side. Example with defaults: "-5" gives Zahlenwert 0, a "not smaller than 0"
    ''' message and False. "abc" makes CDbl throw, giving "Ungültige Angaben" with Zahlenwert
    ''' unchanged. CDbl parses with the current culture's decimal separator.
    ''' </summary>
    Public Shared Function TextPruefen(ByVal Eingabe As String, ByRef Zahlenwert As Double, ByRef Meldung As String, _
                                       Optional ByVal MinWert As Double = 0, Optional ByVal Maxwert As Double = Double.NaN) As Boolean
        Try
            ' For a null or empty input, Zahlenwert is left untouched and Meldung is only set on
            ' failure, so callers should not read Meldung after True.
            If String.IsNullOrEmpty(Eingabe) Then
                Meldung = _Resourcen.Text("Fehlende Angaben")
                Return False
            Else
                Zahlenwert = CDbl(Eingabe)
                If Not Double.IsNaN(MinWert) AndAlso Zahlenwert < MinWert Then
                    ' The value is clamped to the violated bound so the caller can show or use the
                    ' nearest allowed value.
                    Zahlenwert = MinWert
                    Meldung = _Resourcen.Text("Wert kann nicht kleiner als {0} sein!", MinWert)
                    Return False
                End If
                If Not Double.IsNaN(MaxWert) AndAlso Zahlenwert > MaxWert Then
                    Meldung = _Resourcen.Text("Wert kann nicht größer als {0} sein!", MaxWert)
                    Zahlenwert = MaxWert
                    Return False
                End If
                Return True
            End If

        Catch ex As Exception
            Meldung = _Resourcen.Text("Ungültige Angaben")
            Return False
        End Try
    End Function

End Class
