''' <summary>
''' Shared helpers that format numbers with SI prefixes and parse them back, search and pad strings,
''' and convert between text, TimeSpan and DateTime. FormatEinheit and Praeffix rely on
''' SkalaEinheit, which picks a prefix through FixPowerWert and turns it into a divisor with
''' EinheitenKoefizient; FormatSignifikant rounds the scaled value. ParseEinheit reverses this
''' through EinheitenKoefizient and GetDouble. StrToDateTime runs StrToTimeSpan and StrToDate on the
''' same string and format and adds the results. Most routines catch their own exceptions and return
''' a fallback value such as DefaultValue, TimeSpan.MinValue or 86400 seconds.
''' </summary>
Public Class clsTools
    'Hilfsroutinen
    Private Shared SEKUNDEN_PRO_TAG As Integer = 3600 * 24
    ''' <summary>
    ''' Divides Wert by the prefix coefficient and appends the prefix and unit. Example: 12345 with
    ''' "V" gives prefix "k" and Koeff 1000, so 12.345 is rounded to 5 significant digits and the
    ''' result is "12.345 kV".
    ''' </summary>
    Public Shared Function FormatEinheit(ByVal Wert As Double, _
                                         ByVal Einheit As String, _
                                         Optional ByVal ZahlenFormat As String = "", _
                                         Optional ByVal AbstandZeichen As String = " ", _
                                         Optional ByVal UnzulaessigerPraeffix As String = "", _
                                         Optional ByVal SignifikanteStellen As Integer = 5, _
                                         Optional ByVal NullwertGrenze As Double = 0.00000000000000000001, _
                                         Optional ByVal Power As Integer = 1) As String
        Dim strPraeffix As String = vbNullString
        Dim dblKoeff As Double

        ' strPraeffix and dblKoeff are filled by reference, so the prefix and the divisor always
        ' come from the same choice.
        SkalaEinheit(Wert, strPraeffix, dblKoeff, UnzulaessigerPraeffix, Power)

        ' An empty ZahlenFormat selects significant-digit rounding; any other value is used as a
        ' VB Format pattern.
        If ZahlenFormat = "" Then
            Return FormatSignifikant(Wert / dblKoeff, SignifikanteStellen, NullwertGrenze) + AbstandZeichen + strPraeffix + Einheit
        Else
            Return Format(Wert / dblKoeff, ZahlenFormat) + AbstandZeichen + strPraeffix + Einheit
        End If
    End Function

    ''' <summary>
    ''' Runs the same prefix choice as FormatEinheit but returns only the prefix and discards the
    ''' coefficient.
    ''' </summary>
    Public Shared Function Praeffix(ByVal Wert As Double, _
                                    Optional ByVal UnzulaessigerPraeffix As String = "", _
                                    Optional ByVal Power As Integer = 1) As String
        Dim strPraeffix As String = vbNullString
        Dim dblKoeff As Double

        SkalaEinheit(Wert, strPraeffix, dblKoeff, UnzulaessigerPraeffix, Power)

        Return strPraeffix
    End Function

    Public Shared Sub SkalaEinheit(ByVal Wert As Double, _
                                   ByRef Praeffix As String, _
                                   ByRef Koeff As Double, _
                                   Optional ByVal UnzulaessigerPraeffix As String = "", _
                                   Optional ByVal Power As Integer = 1)

        ' The absolute value lets negative numbers pick the same prefix as positive ones. The
        ' factor 1.000001 lifts results that fall just short of a power of ten: 999.9999999
        ' becomes 1000.0009…, so Fix at the k level yields 1 rather than 0.
        Wert = 1.000001 * Math.Abs(Wert)

        ' Branches test magnitudes from largest to smallest, and Fix(...) >= 1 means the value
        ' reaches 10^-Exp. Excluding a prefix also excludes every prefix farther from 1: with "k"
        ' excluded, a value of 5e6 skips G, M and k and ends at "" with Koeff 1. Because And does
        ' not short-circuit, every test in a line is evaluated.
        If FixPowerWert(Wert, -9, Power) >= 1 And InStr(UnzulaessigerPraeffix, "k") < 1 And InStr(UnzulaessigerPraeffix, "M") < 1 And InStr(UnzulaessigerPraeffix, "G") < 1 Then
            Praeffix = "G"
        ElseIf FixPowerWert(Wert, -6, Power) >= 1 And InStr(UnzulaessigerPraeffix, "k") < 1 And InStr(UnzulaessigerPraeffix, "M") < 1 Then
            Praeffix = "M"
        ElseIf FixPowerWert(Wert, -3, Power) >= 1 And InStr(UnzulaessigerPraeffix, "k") < 1 Then
            Praeffix = "k"
        ElseIf FixPowerWert(Wert, 0, Power) >= 1 Then
            Praeffix = ""
        ElseIf FixPowerWert(Wert, 3, Power) >= 1 And InStr(UnzulaessigerPraeffix, "m") < 1 Then
            Praeffix = "m"
        ElseIf FixPowerWert(Wert, 6, Power) >= 1 And InStr(UnzulaessigerPraeffix, "m") < 1 And InStr(UnzulaessigerPraeffix, "µ") < 1 Then
            Praeffix = "µ"
        ElseIf FixPowerWert(Wert, 9, Power) >= 1 And InStr(UnzulaessigerPraeffix, "m") < 1 And InStr(UnzulaessigerPraeffix, "µ") < 1 And InStr(UnzulaessigerPraeffix, "n") < 1 Then
            Praeffix = "n"
        ElseIf FixPowerWert(Wert, 12, Power) >= 1 And InStr(UnzulaessigerPraeffix, "m") < 1 And InStr(UnzulaessigerPraeffix, "µ") < 1 And InStr(UnzulaessigerPraeffix, "n") < 1 And InStr(UnzulaessigerPraeffix, "p") < 1 Then
            Praeffix = "p"
        Else
            Praeffix = ""
        End If
        ' The coefficient is raised to Power for squared or cubed units. Example: 2e6 with Power 2
        ' has a root of about 1414, so "k" is chosen and Koeff is 1e6, which gives a displayed
        ' value of 2.
        Koeff = EinheitenKoefizient(Praeffix) ^ Power
    End Sub

    ''' <summary>
    ''' For Power other than 1, takes the Power-th root first, so the prefix matches the linear
    ''' dimension. Fix truncates, and Wert is already non-negative.
    ''' </summary>
    Private Shared Function FixPowerWert(ByVal Wert As Double, ByVal Exp As Integer, ByVal Power As Integer) As Double
        If Power = 1 Then
            Return Fix(Wert * 10 ^ Exp)
        Else
            Return Fix(Wert ^ (1 / Power) * 10 ^ Exp)
        End If
    End Function
    ''' <summary>
    ''' Unknown strings, including "", map to 1. ParseEinheit relies on this when the last character
    ''' is not a prefix.
    ''' </summary>
    Private Shared Function EinheitenKoefizient(ByVal Praeffix As String) As Double
        Select Case Praeffix
            Case "G" : Return 1000000000
            Case "M" : Return 1000000
            Case "k" : Return 1000
            Case "m" : Return 0.001
            Case "µ" : Return 0.000001
            Case "n" : Return 0.000000001
            Case "p" : Return 0.000000000001
            Case Else : Return 1
        End Select
    End Function
    ''' <summary>
    ''' The comma is replaced so that Val, which always expects a dot, reads "1,5" as 1.5. Val reads
    ''' leading numeric text and stops at the first character it cannot use, so "12.5x" gives 12.5.
    ''' </summary>
    Public Shared Function GetDouble(ByVal Zahl As String, Optional ByVal DefaultValue As Double = Double.NaN) As Double
        Try
            Zahl = Replace(Zahl, ",", ".")
            Return Val(Zahl)
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function
    ''' <summary>
    ''' Konvertiert den Wert in eine Zahl mit Einheit
    ''' </summary>
    ''' <param name="Wert"></param>
    ''' <param name="Einheit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ParseEinheit(ByVal Wert As String, ByVal Einheit As String, Optional ByVal DefaultValue As Double = Double.NaN) As Double
        ' Example: "4,7kΩ" with Einheit "Ω" becomes "4,7k". "k" is then split off as factor 1000,
        ' and "4,7" parses to 4.7, which gives 4700. Replace removes every occurrence of the unit
        ' text.
        Try
            Dim Faktor As Double = 1
            Wert = Replace(Wert, Einheit, "")

            'Praeffixbehandlung
            If Not (IsNumeric(Right(Wert, 1))) Then
                ' Any non-digit last character, such as a space, is removed; unknown characters
                ' give factor 1.
                Faktor = EinheitenKoefizient(Right(Wert, 1))
                ' For an empty Wert, Left receives length -1 and throws, so the Catch returns
                ' DefaultValue.
                Wert = Left(Wert, Len(Wert) - 1)
            End If
            Dim temp As Double = GetDouble(Wert, Double.NaN)
            If Double.IsNaN(temp) Then
                Return DefaultValue
            Else
                Return temp * Faktor
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Scans left to right and grows the longest run that IsNumeric accepts, restarting at a digit
    ''' when the run cannot be extended. A run counts only when a following character ends it. With
    ''' Zusatz set, that character must start Zusatz, or the run is dropped and scanning continues.
    ''' Example: "U=12V" with Zusatz "V" sets Zahl to 12. A number at the very end of the text ends
    ''' no run, so the result is False.
    ''' </summary>
    Public Shared Function FindNumber(ByRef Ausdruck As String, ByRef Zahl As Double, Optional ByVal Zusatz As String = "", Optional ByVal ZahlLoeschen As Boolean = False) As Boolean
        Dim strZahl As String = ""
        Dim strZeichen As String

        For i As Integer = 1 To Len(Ausdruck)
            strZeichen = strZahl + Mid(Ausdruck, i, 1)
            If IsNumeric(strZeichen) Then
                strZahl = strZeichen
            ElseIf IsNumeric(Mid(Ausdruck, i, 1)) Then
                strZahl = Mid(Ausdruck, i, 1)
            ElseIf Not String.IsNullOrEmpty(strZahl) Then
                If String.IsNullOrEmpty(Zusatz) Then
                    Zahl = CDbl(strZahl)
                    ' Replace removes every occurrence of the digits in Ausdruck, not only the one
                    ' that was found.
                    If ZahlLoeschen Then Ausdruck = Replace(Ausdruck, strZahl, "")
                    Return True
                ElseIf Mid(Ausdruck, i, Len(Zusatz)) = Zusatz Then
                    Zahl = CDbl(strZahl)
                    If ZahlLoeschen Then Ausdruck = Replace(Ausdruck, strZahl + Zusatz, "")
                    Return True
                Else
                    strZahl = ""
                End If
            End If
        Next i
        Return False
    End Function

    Public Shared Function Trunc(ByVal Wert As Double) As Double
        Dim result As Double
        ' Returns the fractional part in the range 0 to below 1, also for negative input: -2.25 -
        ' (-2) = -0.25, and adding 1 gives 0.75.
        result = Wert - Fix(Wert)
        If result < 0 Then result += 1
        Return result
    End Function

    Public Shared Function FormatSignifikant(ByVal Zahl As Double, Optional ByVal SignifikanteStellen As Integer = 5, Optional ByVal NullwertGrenze As Double = 0.00000000000000000001) As String
        ' Magnitudes below NullwertGrenze print as "0". Otherwise the Double from ZahlSignifikant
        ' is converted to String implicitly.
        If Math.Abs(Zahl) < NullwertGrenze Then Return "0"
        Return ZahlSignifikant(Zahl, SignifikanteStellen)
    End Function
    Public Shared Function ZahlSignifikant(ByVal Zahl As Double, ByVal SignifikanteStellen As Integer) As Double
        Try
            If Zahl = 0 Then Return Zahl

            ' The exponent shifts the wanted digits in front of the decimal point. For 12.3456789
            ' with 5 digits, Ceiling(Log10) = 2, so the multiplier is 10^3, Round gives 12346, and
            ' dividing gives 12.346. Math.Round rounds midpoints to even.
            Dim lngMultiplikator As Double = 10 ^ CInt(SignifikanteStellen - Math.Ceiling(Math.Log10(Math.Abs(Zahl))))
            Return Math.Round(Zahl * lngMultiplikator) / lngMultiplikator
        Catch ex2 As Exception
            Return Zahl
        End Try
    End Function

    Public Shared Function PadL(Text As String, Len As Integer, Optional ByVal Zeichen As Char = " "c) As String
        ' String linksbündig mit Zeichen auf Länge auffüllen
        ' Text - Eingabetext
        ' Len - Auffüllen auf Länge
        ' Zeichen - Das verwendete Zeichen zum Auffüllen (Standardwert=" ")

        ' Der Eingabetext ist bereits länger als das gewünschte Ergebnis
        If Text.Length >= Len Then
            ' A Text of Nothing throws at Text.Length; the same holds in PadR.
            Return Text
        End If

        ' Text wird durch Vorstellen von (Len-Text.Length) vielen Zeichen auf die Gesamtlänge LEN gebracht
        Return StrDup(Len - Text.Length, Zeichen) + Text
    End Function

    Public Shared Function PadR(Text As String, Len As Integer, Optional ByVal Zeichen As Char = " "c) As String
        ' String rechtsbündig mit Zeichen auf Länge auffüllen
        ' Text - Eingabetext
        ' Len - Auffüllen auf Länge
        ' Zeichen - Das verwendete Zeichen zum Auffüllen (Standardwert=" ")

        ' Der Eingabetext ist bereits länger als das gewünschte Ergebnis
        If Text.Length >= Len Then
            Return Text
        End If

        ' Text wird durch Anfügen von (Len-Text.Length) vielen Zeichen auf die Gesamtlänge LEN gebracht
        Return Text + StrDup(Len - Text.Length, Zeichen)
    End Function

    Public Shared Function AddSec(ByVal dt As DateTime, _
                                   ByVal nSec As Integer) As DateTime
        Return dt.AddSeconds(nSec)
    End Function
    Public Shared Function DiffSec(ByVal dt1 As DateTime, _
                                     ByVal dt2 As DateTime) As Integer
        Try
            ' A DateTime compared with Nothing matches its default value, so unset dates give
            ' -86400 for dt1 or +86400 for dt2.
            If dt1 = Nothing Then Return -SEKUNDEN_PRO_TAG
            If dt2 = Nothing Then Return SEKUNDEN_PRO_TAG

            ' The result is dt1 minus dt2 in seconds. A difference too large for Integer makes
            ' CInt throw, and the Catch returns 86400.
            Return CInt(DateDiff("s", dt2, dt1))
        Catch ex As Exception
            Return SEKUNDEN_PRO_TAG
        End Try
    End Function

    Public Shared Function hh_mm_to_TimeSpan(ByVal hh_mm As String) As TimeSpan
        Try
            Dim lngPos As Integer = InStr(hh_mm, ":")

            If lngPos > 0 Then
                ' The hours are always the first two characters, and the minutes are the two after
                ' the colon: "07:30" gives 7 h 30 min. "7:30" fails on "7:" and returns MinValue.
                Return TimeSpan.FromHours(CInt(Mid(hh_mm, 1, 2))) + _
                        TimeSpan.FromMinutes(CInt(Mid(hh_mm, lngPos + 1, 2)))
            ElseIf hh_mm = "" Then
                Return TimeSpan.MinValue
            Else
                Return TimeSpan.FromHours(CInt(hh_mm))
            End If
        Catch ex As Exception
            Return TimeSpan.MinValue
        End Try
    End Function

    Public Shared Function TimeSpan_to_hh_mm_ss_m(ByVal Zeit As TimeSpan) As String
        Try
            ' The first 10 characters of the default TimeSpan text keep tenths of a second:
            ' 01:02:03.4567 gives "01:02:03.4". A day part or a sign shifts this window.
            Return Left(Zeit.ToString, 10)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Shared Function TimeSpanToString(ByVal ts As TimeSpan) As String
        Dim temp As String = ts.Hours.ToString("00") & ":" & _
                             ts.Minutes.ToString("00") & ":" & _
                             ts.Seconds.ToString("00")

        ' Days are shown only when positive; otherwise the hours field holds only ts.Hours.
        If ts.Days > 0 Then temp = ts.Days.ToString & " " & temp

        Return temp
    End Function

    Public Shared Function PositivFormat(ByVal Zahl As Single, Optional ByVal Nachkommastellen As Integer = 0, Optional ByVal Nullwert As String = "") As String
        ' NaN, zero and negative numbers all return Nullwert. For positive numbers, two decimals
        ' use the pattern "#0.00".
        If Single.IsNaN(Zahl) OrElse Zahl <= 0 Then Return Nullwert

        If Nachkommastellen > 0 Then
            Return Format(Zahl, "#0." & StrDup(Nachkommastellen, "0"))
        Else
            Return Format(Zahl, "#0")
        End If
    End Function

    Public Delegate Function TranslateDelegate(ByVal text As String) As String
    ''' <summary>
    ''' Matches TranslateDelegate's signature and returns the text unchanged.
    ''' </summary>
    Public Shared Function TranslateNoOp(ByVal text As String) As String
        Return text
    End Function
    Public Shared Function StrToTimeSpan(ByVal Zeit As String, ByVal TimeFormat As String) As TimeSpan
        Dim Stunden, Minuten, Sekunden As Integer
        Try
            ' The position of a token in TimeFormat is used as an index into Zeit, so the value
            ' must line up character by character with the format: "HH:mm:ss" reads hours at 1,
            ' minutes at 4 and seconds at 7. Hours and minutes are matched case-sensitively, so
            ' month "MM" is not read as minutes; seconds match either case. A missing token leaves
            ' 0.
            Dim lngPos As Integer = InStr(TimeFormat, "HH", CompareMethod.Binary)
            If lngPos > 0 Then
                Stunden = CInt(Mid$(Zeit, lngPos, 2))
            Else
                lngPos = InStr(TimeFormat, "H", CompareMethod.Binary)
                If lngPos > 0 Then Stunden = CInt(Mid$(Zeit, lngPos, 1))
            End If

            lngPos = InStr(TimeFormat, "mm", CompareMethod.Binary)
            If lngPos > 0 Then
                Minuten = CInt(Mid$(Zeit, lngPos, 2))
            Else
                lngPos = InStr(TimeFormat, "m", CompareMethod.Binary)
                If lngPos > 0 Then Minuten = CInt(Mid$(Zeit, lngPos, 1))
            End If

            lngPos = InStr(UCase(TimeFormat), "SS", CompareMethod.Binary)
            If lngPos > 0 Then
                Sekunden = CInt(Mid$(Zeit, lngPos, 2))
            Else
                lngPos = InStr(UCase(TimeFormat), "S", CompareMethod.Binary)
                If lngPos > 0 Then Sekunden = CInt(Mid$(Zeit, lngPos, 1))
            End If

            Return New TimeSpan(Stunden, Minuten, Sekunden)
        Catch ex As Exception
            Return TimeSpan.MinValue
        End Try
    End Function

    Public Shared Function StrToDate(ByVal Datum As String, ByVal DateFormat As String) As DateTime
        Dim lngPos As Integer
        Dim Jahr, Monat, Tag As Integer
        Try
            ' Day and year match in either case, while the month needs uppercase "M" so that
            ' minute "mm" is not taken. A two-digit year has 2000 added.
            lngPos = InStr(UCase(DateFormat), "DD", CompareMethod.Binary)
            If lngPos > 0 Then
                Tag = CInt(Mid$(Datum, lngPos, 2))
            Else
                lngPos = InStr(UCase(DateFormat), "D", CompareMethod.Binary)
                If lngPos > 0 Then Tag = CInt(Mid$(Datum, lngPos, 1))
            End If

            lngPos = InStr(DateFormat, "MM", CompareMethod.Binary)
            If lngPos > 0 Then
                Monat = CInt(Mid$(Datum, lngPos, 2))
            Else
                lngPos = InStr(DateFormat, "M", CompareMethod.Binary)
                If lngPos > 0 Then Monat = CInt(Mid$(Datum, lngPos, 1))
            End If

            lngPos = InStr(UCase(DateFormat), "YYYY", CompareMethod.Binary)
            If lngPos > 0 Then
                Jahr = CInt(Mid$(Datum, lngPos, 4))
            Else
                lngPos = InStr(UCase(DateFormat), "YY", CompareMethod.Binary)
                If lngPos > 0 Then Jahr = 2000 + CInt(Mid$(Datum, lngPos, 2))
            End If

            Return DateSerial(Jahr, Monat, Tag)
        Catch ex As Exception
            Return DateSerial(Nothing, Nothing, Nothing)
        End Try
    End Function

    Public Shared Function StrToDateTime(ByVal Zeitstempel As String, ByVal ZeitstempelFormat As String) As Date
        ' Both parsers read the same string with the same format, so one combined pattern such as
        ' "dd.MM.yyyy HH:mm:ss" serves both.
        Dim tmpTime As TimeSpan = StrToTimeSpan(Zeitstempel, ZeitstempelFormat)
        Dim tmpDate As Date = StrToDate(Zeitstempel, ZeitstempelFormat)
        Return tmpDate.Add(tmpTime)
    End Function

    Public Shared Sub StringListe(ByRef Liste As String, ByVal Eintrag As String, _
                                  Optional ByVal VerbindungZeichen As String = vbCrLf, _
                                  Optional ByVal KeineDoppelten As Boolean = False)
        If String.IsNullOrEmpty(Eintrag) Then Exit Sub

        If String.IsNullOrEmpty(Liste) Then
            Liste = Eintrag
        ElseIf KeineDoppelten Then
            ' Wrapping the list and the entry in the separator matches only whole entries. With
            ' separator ",", the list "ab" and the entry "a" give ",ab," and ",a,", which do not
            ' match, so "a" is appended.
            If InStr(VerbindungZeichen + Liste + VerbindungZeichen, VerbindungZeichen + Eintrag + VerbindungZeichen) <= 0 Then
                Liste += VerbindungZeichen + Eintrag
            End If
        Else
            Liste += VerbindungZeichen + Eintrag
        End If
    End Sub

    Public Shared Function StringAnzahl(ByVal Zeichen As String, ByVal Suchzeichen As String) As Integer
        Dim lngStart As Integer = 1
        Dim lngPos As Integer
        Dim lngAnzahl As Integer = 0

        Do
            lngPos = InStr(lngStart, Zeichen, Suchzeichen)
            If (lngPos <= 0) Then Exit Do

            lngAnzahl += 1
            ' The search resumes after the whole match, so only non-overlapping occurrences are
            ' counted: "aaaa" with "aa" gives 2.
            lngStart = lngPos + Len(Suchzeichen)
        Loop

        Return lngAnzahl
    End Function
End Class
