Imports SyviNor
Imports InstromKernel

''' <summary>
''' Every member is Shared and the class holds no fields, so callers use it without creating an
''' instance.
''' </summary>
Public Class clsETNetz

    ''' <summary>
    ''' Builds a per-phase percentage figure from the voltage difference between each phase U(1..3)
    ''' and the reference U(0), measured against Strom.Ub0. The output is three entries in brackets
    ''' with a trailing "%", for example "[2.00 1.85 x] %".
    ''' </summary>
    Public Shared Function GetDeltaUErgebnis(Strom As clsObjekt.IStrom) As String
        Dim Ergebnis As String = ""
        ' Temp starts as Nothing and is passed to clsTools.StringListe together with each entry
        ' and a space separator. The result is then wrapped in brackets.
        Dim Temp As String = Nothing

        Try
            Dim U1 As Komplex
            Dim U2 As Komplex
            Dim Ub0 As Double = Strom.Ub0
            Dim Delta As Komplex

            ' U(0) is read once before the loop and used as the common reference for all three
            ' phases.
            U2 = Strom.U(0)

            For N As Integer = 1 To 3

                U1 = Strom.U(N)
                Delta = U1 - U2

                ' If the phase voltage or its difference to the reference has magnitude zero, the
                ' entry is "x" instead of a number.
                If Delta.Betrag = 0 OrElse U1.Betrag = 0 Then
                    clsTools.StringListe(Temp, "x", " ")
                Else
                    ' Worked example: Ub0 = 230 and |U(N) - U(0)| = 225.4 give (230 - 225.4) / 230
                    ' * 100 = 2.00. A difference equal to Ub0 gives 0.00, and a larger one gives a
                    ' negative value.
                    clsTools.StringListe(Temp, Format((Ub0 - Delta.Betrag) / Ub0 * 100, "0.00"), " ")
                End If

            Next

            Ergebnis = "[" & Temp & "] %"

        Catch exp As Exception
            AppError.Message(exp)
            Ergebnis = "?"
        End Try

        Return Ergebnis
    End Function

    ''' <summary>
    ''' Lists the magnitude of each phase voltage measured against U(0), with one decimal. If
    ''' MitNullleiter is set, the magnitude of U(0) itself is added as a fourth entry, for example
    ''' "[229.5 229.1 230.0 0.5] V".
    ''' </summary>
    Public Shared Function GetUErgebnis(Strom As clsObjekt.IStrom, Optional MitNullleiter As Boolean = False) As String

        Dim Ergebnis As String = ""
        Dim Temp As String = Nothing

        Try

            ' Ergebnisse keeps the three phase voltages at indices 0 to 2, which is phase N minus
            ' one.
            Dim Ergebnisse(2) As Komplex
            Dim Ue As Komplex
            Dim Delta As Komplex

            Ue = Strom.U(0)

            For N As Integer = 1 To 3

                Ergebnisse(N - 1) = Strom.U(N)
                ' The difference is complex, so its magnitude includes the phase angle. For
                ' example, U(1) = 230 and U(0) = 0.5, both real, give 229.5.
                Delta = Ergebnisse(N - 1) - Ue

                clsTools.StringListe(Temp, Format(Delta.Betrag, "0.0"), " ")

            Next

            ' The neutral entry is appended last, after the three phase values, so the phase order
            ' in the string stays 1, 2, 3 either way.
            If MitNullleiter Then
                clsTools.StringListe(Temp, Format(Strom.U(0).Betrag, "0.0"), " ")
            End If

            Ergebnis = "[" & Temp & "] V"

        Catch exp As Exception
            AppError.Message(exp)
            Ergebnis = "?"
        End Try

        Return Ergebnis
    End Function

    ''' <summary>
    ''' Lists current magnitudes for phases 1 to 3 with one decimal, then optionally the magnitude
    ''' of I(0). The output ends with " A".
    ''' </summary>
    Public Shared Function GetIErgebnis(Strom As clsObjekt.IStrom, Optional MitNullleiter As Boolean = False) As String

        Try

            Dim Temp As String = Nothing
            Dim Current As Komplex

            ' The loop starts at 0 but skips index 0 inside. I(0) is only added after the loop,
            ' when MitNullleiter is set, so it always appears last.
            For N As Integer = 0 To 3

                Current = Strom.I(N)

                If N <> 0 Then

                    ' Magnitudes above 1e30 are not printed. Double.NaN is formatted in their
                    ' place, keeping the count and position of entries unchanged.
                    If Current.Betrag > 1.0E+30 Then
                        clsTools.StringListe(Temp, Format(Double.NaN, "0.0"), " ")
                    Else
                        clsTools.StringListe(Temp, Format(Current.Betrag, "0.0"), " ")
                    End If

                End If

            Next

            If MitNullleiter Then
                ' The neutral current uses the same 1e30 cut-off as the phases.
                If Strom.I(0).Betrag > 1.0E+30 Then
                    clsTools.StringListe(Temp, Format(Double.NaN, "0.0"), " ")
                Else
                    clsTools.StringListe(Temp, Format(Strom.I(0).Betrag, "0.0"), " ")
                End If

            End If
            Return "[" & Temp & "] A"

        Catch exp As Exception
            AppError.Message(exp)
            Return "?"
        End Try

    End Function

    ''' <summary>
    ''' Total active power is the plain sum of P(1) to P(3), formatted by clsTools.FormatEinheit
    ''' with the unit "W". Index 0 does not contribute.
    ''' </summary>
    Public Shared Function GetPErgebnis(Strom As clsObjekt.IStrom) As String

        Try

            Dim SummeP As Double = 0

            For N As Integer = 1 To 3

                SummeP += Strom.P(N)

            Next

            Return clsTools.FormatEinheit(SummeP, "W", "", " ")

        Catch exp As Exception
            AppError.Message(exp)
            Return "?"
        End Try

    End Function
    ''' <summary>
    ''' Total reactive power is the sum of Q(1) to Q(3) and may be negative. Its sign passes through
    ''' to FormatEinheit.
    ''' </summary>
    Public Shared Function GetQErgebnis(Strom As clsObjekt.IStrom) As String

        Try

            Dim SummeQ As Double = 0

            For N As Integer = 1 To 3

                SummeQ += Strom.Q(N)

            Next

            ' Sums whose absolute value is below 0.1 are shown as 0 var, so a residue such as 0.03
            ' var is not displayed. Only the non-zero branch passes the extra "m" argument to
            ' FormatEinheit.
            If Math.Abs(SummeQ) >= 0.1 Then
                Return clsTools.FormatEinheit(SummeQ, "var", "", " ", "m")
            End If

            Return clsTools.FormatEinheit(0, "var", "", " ")

        Catch exp As Exception
            AppError.Message(exp)
            Return "?"
        End Try

    End Function
    ''' <summary>
    ''' Apparent power adds the per-phase magnitudes sqrt(P² + Q²) instead of taking the magnitude
    ''' of the summed P and Q. For example, phase 1 with P=3 and Q=4 and phase 2 with P=3 and Q=-4
    ''' give 5 + 5 = 10 VA, whereas sqrt(6² + 0²) would give 6.
    ''' </summary>
    Public Shared Function GetSErgebnis(Strom As clsObjekt.IStrom) As String

        Try
            Dim SummeS As Double = 0

            For N As Integer = 1 To 3

                SummeS += Math.Sqrt((Strom.P(N) ^ 2 + Strom.Q(N) ^ 2))
            Next

            Return clsTools.FormatEinheit(SummeS, "VA", "", " ")

        Catch exp As Exception
            AppError.Message(exp)
            Return "?"
        End Try

    End Function

    ''' <summary>
    ''' Formats a trip time given in seconds. Zero or negative means no value and gives an empty
    ''' string. The order of checks matters: the &lt;= 0 test must come first, or negative times
    ''' would show as "&lt; 0.01s".
    ''' </summary>
    Public Shared Function FormatAbschaltzeit(Abschaltzeit As Double) As String

        If Abschaltzeit <= 0 Then

            Return ""

        ElseIf Abschaltzeit > 3599 Then

            ' Anything above 3599 s, for example 3599.5, is shown only as "> 1h".
            Return "> 1h"

        ElseIf Abschaltzeit < 0.01 Then

            ' The Double 0.01 is converted to text implicitly, so its decimal separator follows
            ' the current culture.
            Return "< " & 0.01 & "s"

        Else

            ' Values from 0.01 up to 3599 are passed to FormatSignifikant with 2 significant
            ' digits. For example, 0.4 is formatted by FormatSignifikant(0.4, 2), followed by "s".
            Return clsTools.FormatSignifikant(Abschaltzeit, 2) & "s"

        End If


    End Function
    ''' <summary>
    ''' Zero or negative trip currents give an empty string. Positive values are formatted with the
    ''' unit "A" by FormatEinheit.
    ''' </summary>
    Public Shared Function FormatAusloesestrom(Ausloesestrom As Double) As String

        If Ausloesestrom <= 0 Then

            Return ""

        Else

            Return clsTools.FormatEinheit(Ausloesestrom, "A", "", " ")

        End If


    End Function

    ''' <summary>
    ''' Returns the short device code for a class ID, taken as an Integer. This must stay the
    ''' inverse of GetClassID_from_GK: any code added here needs a matching case there, or it will
    ''' read back as unbekannt. IDs without a code give "?".
    ''' </summary>
    Public Shared Function GetGeraeteKennung(ClassID As Integer) As String

        Select Case ClassID
            Case clsDef.enmClassID.Sicherung_HAK
                Return "HAK"
            Case clsDef.enmClassID.Leistungsschalter
                Return "LSS"
            Case clsDef.enmClassID.Sicherung_F
                Return "F"
            Case clsDef.enmClassID.Sicherung_FI
                Return "FI"
            Case clsDef.enmClassID.Sicherung_FLT
                Return "FLT"
            Case clsDef.enmClassID.Sicherung_SHLS
                Return "SHLS"
            Case clsDef.enmClassID.Sicherung_LSFI
                Return "LSFI"
            Case clsDef.enmClassID.Sicherung_LS
                Return "LS"
            Case clsDef.enmClassID.Motorschutz
                Return "MSS"
            Case clsDef.enmClassID.Schalter_Normal
                Return "S"
            Case clsDef.enmClassID.Klemme
                Return "K"
            Case clsDef.enmClassID.Zaehler
                Return "Z"
            Case clsDef.enmClassID.Verlaengerung
                Return "V"
            Case clsDef.enmClassID.Kommentar
                Return "C"
            Case Else
                Return "?"
        End Select

    End Function

    ''' <summary>
    ''' Reverse lookup of GetGeraeteKennung. Each of its 14 codes maps back to the same class ID.
    ''' "?", an empty string and any other text give enmClassID.unbekannt.
    ''' </summary>
    Public Shared Function GetClassID_from_GK(Geraetekunnung As String) As clsDef.enmClassID
        Select Case Geraetekunnung
            Case "F" : Return clsDef.enmClassID.Sicherung_F

            Case "FLT" : Return clsDef.enmClassID.Sicherung_FLT

            Case "HAK" : Return clsDef.enmClassID.Sicherung_HAK

            Case "LS" : Return clsDef.enmClassID.Sicherung_LS

            Case "FI" : Return clsDef.enmClassID.Sicherung_FI

            Case "SHLS" : Return clsDef.enmClassID.Sicherung_SHLS

            Case "LSFI" : Return clsDef.enmClassID.Sicherung_LSFI

            Case "LSS" : Return clsDef.enmClassID.Leistungsschalter

            Case "MSS" : Return clsDef.enmClassID.Motorschutz

            Case "S" : Return clsDef.enmClassID.Schalter_Normal

            Case "K" : Return clsDef.enmClassID.Klemme

            Case "Z" : Return clsDef.enmClassID.Zaehler

            Case "V" : Return clsDef.enmClassID.Verlaengerung

            Case "C" : Return clsDef.enmClassID.Kommentar

            Case Else
                Return clsDef.enmClassID.unbekannt
        End Select

    End Function

    ''' <summary>
    ''' Nine class IDs count as protective devices. Schalter_Normal, Klemme, Zaehler, Verlaengerung
    ''' and Kommentar have device codes too, but return False here.
    ''' </summary>
    Public Shared Function IstSchutzorgan(ClassID As clsDef.enmClassID) As Boolean

        Select Case ClassID
            Case clsDef.enmClassID.Sicherung_HAK,
                 clsDef.enmClassID.Sicherung_F,
                 clsDef.enmClassID.Sicherung_FI,
                 clsDef.enmClassID.Sicherung_LS,
                 clsDef.enmClassID.Motorschutz,
                 clsDef.enmClassID.Sicherung_FLT,
                 clsDef.enmClassID.Sicherung_SHLS,
                 clsDef.enmClassID.Leistungsschalter,
                 clsDef.enmClassID.Sicherung_LSFI
                Return True

            Case Else
                Return False

        End Select

    End Function

    ''' <summary>
    ''' Translated full name of a class, used as the {0} argument in the error-text properties
    ''' below. Verteilung is shown as "Abgang". Unlisted IDs give "????", which is not passed
    ''' through Translate.
    ''' </summary>
    Public Shared Function ClassIDName(ClassID As clsDef.enmClassID) As String

        Select Case ClassID
            Case clsDef.enmClassID.Verteilung
                Return Anwendung.Translate("Abgang")
            Case clsDef.enmClassID.Zweig
                Return Anwendung.Translate("Zweig")
            Case clsDef.enmClassID.Leitung
                Return Anwendung.Translate("Leitung")
            Case clsDef.enmClassID.Verbraucher
                Return Anwendung.Translate("Verbraucher")
            Case clsDef.enmClassID.Zaehler
                Return Anwendung.Translate("Zähler")
            Case clsDef.enmClassID.Sicherung_HAK
                Return Anwendung.Translate("Hausanschlusskasten")
            Case clsDef.enmClassID.Sicherung_F
                Return Anwendung.Translate("Sicherung")
            Case clsDef.enmClassID.Sicherung_FLT
                Return Anwendung.Translate("Sicherungslasttrenner")
            Case clsDef.enmClassID.Sicherung_LS
                Return Anwendung.Translate("Leitungsschutzschalter")
            Case clsDef.enmClassID.Sicherung_FI
                Return Anwendung.Translate("Fehlerstromschutzschalter")
            Case clsDef.enmClassID.Sicherung_SHLS
                Return Anwendung.Translate("Selektiver Hauptleitungsschutzschalter")
            Case clsDef.enmClassID.Sicherung_LSFI
                Return Anwendung.Translate("Kombinierter FI-LS-Schalter")
            Case clsDef.enmClassID.Schalter_Normal
                Return Anwendung.Translate("Schalter")
            Case clsDef.enmClassID.Leistungsschalter
                Return Anwendung.Translate("Leistungsschalter")
            Case clsDef.enmClassID.Klemme
                Return Anwendung.Translate("Klemme")
            Case clsDef.enmClassID.Kommentar
                Return Anwendung.Translate("Allgemeine Komponente")
            Case clsDef.enmClassID.Motorschutz
                Return Anwendung.Translate("Motorschutzschalter")
            Case clsDef.enmClassID.Netzeinspeisung
                Return Anwendung.Translate("Netzeinspeisung")
            Case clsDef.enmClassID.Verlaengerung
                Return Anwendung.Translate("Verlängerung")
            Case clsDef.enmClassID.Baustromverteiler
                Return Anwendung.Translate("Baustromverteiler")
            Case Else
                Return "????"
        End Select

    End Function

    ''' <summary>
    ''' Same classes as ClassIDName, but long names carry hyphen plus vbCrLf breaks for multi-line
    ''' labels. Because the break is part of the string passed to Translate, that string differs
    ''' from the one ClassIDName uses for the same class.
    ''' </summary>
    Public Shared Function ClassBezeichnung(ClassID As clsDef.enmClassID) As String

        Select Case ClassID
            Case clsDef.enmClassID.Verteilung
                Return Anwendung.Translate("Abgang")
            Case clsDef.enmClassID.Zweig
                Return Anwendung.Translate("Zweig")
            Case clsDef.enmClassID.Leitung
                Return Anwendung.Translate("Leitung")
            Case clsDef.enmClassID.Verbraucher
                Return Anwendung.Translate("Verbraucher")
            Case clsDef.enmClassID.Zaehler
                Return Anwendung.Translate("Zähler")
            Case clsDef.enmClassID.Sicherung_HAK
                Return Anwendung.Translate("Hausanschluss-" & vbCrLf & "kasten")
            Case clsDef.enmClassID.Sicherung_F
                Return Anwendung.Translate("Sicherung")
            Case clsDef.enmClassID.Sicherung_FLT
                Return Anwendung.Translate("Sicherungs-" & vbCrLf & "lasttrenner")
            Case clsDef.enmClassID.Sicherung_LS
                Return Anwendung.Translate("Leitungs-" & vbCrLf & "schutzschalter")
            Case clsDef.enmClassID.Sicherung_FI
                Return Anwendung.Translate("Fehlerstrom-" & vbCrLf & "schutzschalter")
            Case clsDef.enmClassID.Sicherung_SHLS
                Return Anwendung.Translate("Selektiver-" & vbCrLf & "Hauptleitungs-" & vbCrLf & "schutzschalter")
            Case clsDef.enmClassID.Sicherung_LSFI
                Return Anwendung.Translate("Kombinierter-" & vbCrLf & "FI-LS-Schalter")
            Case clsDef.enmClassID.Schalter_Normal
                Return Anwendung.Translate("Schalter")
            Case clsDef.enmClassID.Leistungsschalter
                Return Anwendung.Translate("Leistungs-" & vbCrLf & "schalter")
            Case clsDef.enmClassID.Klemme
                Return Anwendung.Translate("Klemme")
            Case clsDef.enmClassID.Kommentar
                Return Anwendung.Translate("Allgemeine-" & vbCrLf & "Komponente")
            Case clsDef.enmClassID.Motorschutz
                Return Anwendung.Translate("Motor-" & vbCrLf & "schutzschalter")
            Case clsDef.enmClassID.Netzeinspeisung
                Return Anwendung.Translate("Netz-" & vbCrLf & "einspeisung")
            Case clsDef.enmClassID.Verlaengerung
                Return Anwendung.Translate("Verlängerung")
            Case clsDef.enmClassID.Baustromverteiler
                Return Anwendung.Translate("Baustromverteiler")
            Case Else
                Return "????"
        End Select

    End Function

    ''' <summary>
    ''' Returns an offset at the top edge for each class. The expressions evaluate to: Zaehler -2,
    ''' HAK 0, F 20, FLT 15, LS 5, FI, LSFI and Motorschutz -12, SHLS -8, Schalter_Normal 12,
    ''' Leistungsschalter and Klemme 10, Baustromverteiler 8, Kommentar 13. Netzeinspeisung,
    ''' Verlaengerung and all others give 0.
    ''' </summary>
    Public Shared Function AnzeigeOffsetTop(Objekt As clsObjekt) As Integer

        Select Case Objekt.ClassID
            Case clsDef.enmClassID.Verbraucher
                ' The Verbraucher case depends on the symbol, so the object is cast to
                ' clsVerbraucher. An object with this ClassID that is not a clsVerbraucher makes
                ' CType throw an InvalidCastException.
                Return AnzeigeOffsetVerbraucher(CType(Objekt, clsVerbraucher))
            Case clsDef.enmClassID.Zaehler
                Return -6 + 4
            Case clsDef.enmClassID.Sicherung_HAK
                Return 6 - 6
            Case clsDef.enmClassID.Sicherung_F
                Return 20
            Case clsDef.enmClassID.Sicherung_FLT
                Return 24 + 8 - 17
            Case clsDef.enmClassID.Sicherung_LS
                Return 20 - 15
            Case clsDef.enmClassID.Sicherung_FI
                Return 20 - 32
            Case clsDef.enmClassID.Sicherung_SHLS
                Return 20 - 28
            Case clsDef.enmClassID.Sicherung_LSFI
                Return 20 - 32
            Case clsDef.enmClassID.Schalter_Normal
                Return 24 + 8 - 20
            Case clsDef.enmClassID.Leistungsschalter
                Return 24 + 8 - 22
            Case clsDef.enmClassID.Baustromverteiler
                Return 8
            Case clsDef.enmClassID.Klemme
                Return 24 + 8 - 22
            Case clsDef.enmClassID.Kommentar
                Return 24 + 8 - 19
            Case clsDef.enmClassID.Motorschutz
                Return 20 - 32
            Case clsDef.enmClassID.Netzeinspeisung
                Return 0
            Case clsDef.enmClassID.Verlaengerung
                Return 0
            Case Else
                Return 0
        End Select


    End Function

    ''' <summary>
    ''' Bottom-edge counterpart of AnzeigeOffsetTop: Zaehler and HAK give 15, Kommentar 12,
    ''' Verbraucher 10, Baustromverteiler 6, every other class 0.
    ''' </summary>
    Public Shared Function AnzeigeOffsetBottom(Objekt As clsObjekt) As Integer

        If Objekt.ClassID = clsDef.enmClassID.Zaehler OrElse Objekt.ClassID = clsDef.enmClassID.Sicherung_HAK Then

            Return 21 - 6

        ElseIf Objekt.ClassID = clsDef.enmClassID.Kommentar Then

            Return 12

        ElseIf Objekt.ClassID = clsDef.enmClassID.Baustromverteiler Then

            Return 6

        ElseIf Objekt.ClassID = clsDef.enmClassID.Verbraucher Then

            Return 10

        Else

            Return 0

        End If

    End Function

    ''' <summary>
    ''' Only the Steckdose and AllgemeinDose symbols get 0. Every other consumer symbol gets 5.
    ''' </summary>
    Private Shared Function AnzeigeOffsetVerbraucher(Verbraucher As clsVerbraucher) As Integer

        Select Case Verbraucher.Param_SymbolID
                ' Nicht am Top offset 


            Case clsDef.enmVerbraucherSymbol.Steckdose,
                 clsDef.enmVerbraucherSymbol.AllgemeinDose


                Return 0
            Case Else
                Return 5
        End Select

    End Function

    ''' <summary>
    ''' Picks the caption for an object's info field. Verteilung gives "Knoten", Verbraucher
    ''' "Bezeichnung", Netzeinspeisung "Netzeinspeisung", and every other ID, including unknown
    ''' ones, "Zweig".
    ''' </summary>
    Public Shared Function ClassIDInfoName(ClassID As clsDef.enmClassID) As String

        If ClassID = clsDef.enmClassID.Verteilung Then
            Return Anwendung.Translate("Knoten")
        ElseIf ClassID = clsDef.enmClassID.Verbraucher Then
            Return Anwendung.Translate("Bezeichnung")
        ElseIf ClassID = clsDef.enmClassID.Netzeinspeisung Then
            Return Anwendung.Translate("Netzeinspeisung")
        Else
            Return Anwendung.Translate("Zweig")
        End If

    End Function

    ''' <summary>
    ''' Works by exclusion: only the five listed IDs return False. Leitung, all device classes and
    ''' any ID added to the enum later count as branch elements unless they are added to this list.
    ''' </summary>
    Public Shared Function IstZweigElement(ClassID As clsDef.enmClassID) As Boolean

        If ClassID = clsDef.enmClassID.Verbraucher OrElse
           ClassID = clsDef.enmClassID.Verteilung OrElse
           ClassID = clsDef.enmClassID.Netzeinspeisung OrElse
           ClassID = clsDef.enmClassID.Zweig OrElse
           ClassID = clsDef.enmClassID.unbekannt Then

            Return False
        Else
            Return True
        End If


    End Function

    ''' <summary>
    ''' Returns the part of a reference designation after its last "-". For example, "=A1-F1-Q3" has
    ''' its last dash at position 7, so Mid$ from position 8 gives "Q3". A string with no dash is
    ''' returned whole.
    ''' </summary>
    Public Shared Function BMK_Kurztext(strBMK As String) As String

        ' Empty, whitespace-only or Nothing input is returned unchanged. Trim turns Nothing into
        ' an empty string, so Len gives 0.
        If Len(Trim(strBMK)) = 0 Then
            Return strBMK
        End If

        Dim I As Long
        Dim nPos As Long = -1

        ' Mid$ is 1-based, and the scan starts at Len - 1, so a dash in the last character is not
        ' found. For example, "F1-" comes back unchanged, while "-F1" finds the dash at position 1
        ' and gives "F1".
        For I = Len(strBMK) - 1 To 1 Step -1

            If Mid$(strBMK, I, 1) = "-" = True Then
                nPos = I
                Exit For
            End If

        Next I

        If nPos > 0 Then
            BMK_Kurztext = Mid$(strBMK, nPos + 1)
        Else
            BMK_Kurztext = strBMK
        End If

    End Function

    ''' <summary>
    ''' Checks whether an object of class ClassVon may be connected to one of class ClassNach. The
    ''' arguments are handed to IsValidConnectIN in swapped order, target first. A rejected pair is
    ''' logged as a warning with both IDs before False is returned.
    ''' </summary>
    Public Shared Function IsValidConnection(ClassVon As Short, ClassNach As Short) As Boolean

        If (IsValidConnectIN(ClassNach, ClassVon)) Then
            Return True
        End If
        AppError.WriteWarning("Invalid Connection: ClassVon = " & ClassVon & ", ClassNach = " & ClassNach)
        Return False

    End Function
    ''' <summary>
    ''' Only three target classes accept a connection. Zweig accepts only Verteilung; Verteilung
    ''' accepts Zweig or Netzeinspeisung; Verbraucher accepts Verteilung or Leitung. Every other
    ''' target, including protective devices, is rejected.
    ''' </summary>
    Private Shared Function IsValidConnectIN(ClassNach As Short, ClassVon As Short) As Boolean

        ' The Short parameters are compared directly with enmClassID values, so callers must pass
        ' the numeric class IDs.
        Select Case ClassNach
            Case clsDef.enmClassID.Zweig
                Return ClassVon = clsDef.enmClassID.Verteilung
            Case clsDef.enmClassID.Verteilung
                Return ClassVon = clsDef.enmClassID.Zweig Or ClassVon = clsDef.enmClassID.Netzeinspeisung
            Case clsDef.enmClassID.Verbraucher
                Return ClassVon = clsDef.enmClassID.Verteilung Or ClassVon = clsDef.enmClassID.Leitung
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Decodes the FehlerStatus bit mask into one translated line per set flag. The lines follow
    ''' the fixed order of the checks below and are joined with vbCrLf. For example, Leiterzuordnung
    ''' and Spannungsfall both set give "Leiterzuordnung", a line break, then "Spannungsfall".
    ''' </summary>
    Public Shared Function FehlerText(Objekt As clsObjekt) As String

        Dim Text As String = ""

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Leiterzuordnung) <> 0 Then

            ' The separator is only added once Text already holds an entry, so the result has no
            ' leading or trailing line break. Every block below repeats this pattern.
            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Leiterzuordnung")
        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Kein_Spannungsfall) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Keine Spannungsfall-Prüf.")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Keine_Strombegrenzung) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Keine Sicherung gefunden")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Spannungsfall) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Spannungsfall")

        End If


        ' This flag is tested independently of Fehler_Spannungsfall, so both lines can appear
        ' together.
        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Spannungsfall_50) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Spannungsfall > 50%")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_StaffelungSchutzorgane) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Staffelung der Schutzorg.")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_UeberstromLeitung) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Überstromschutz")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Strombelastung) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Strombelastung undef.")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Verbraucher) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Verbraucherstromversorg.")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Kurzschlussschutz) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Kurzschlussschutz")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Erdung) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Null-, Schutzleiter")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Kein_HAK) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Kein HAK/Zähler gefunden")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_SchutzorganVerschaltung) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Schutzorgan: Leiterz./Pole")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_SchutzorganBetriebsstrom) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Laststrom")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Selektivitaet) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Nicht selektiv!")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_Stromkreis) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Stromkreis nicht sinnvoll")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_AderAnzahl) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Aderanzahl nicht ausreichend")

        End If


        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_BMK_Undefiniert) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("BMK nicht definiert")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_BMK_NichtEindeutig) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("BMK nicht eindeutig")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_BMK_FalscheAnzahl) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Anzahl der BMK-Knz. entspricht" & vbCrLf & "nicht der Geräteanzahl")

        End If

        If (Objekt.FehlerStatus And clsDef.FlagFehlerStatus.Fehler_SchutzorganVerschaltungMehrdeutig) <> 0 Then

            If Not String.IsNullOrEmpty(Text) Then Text &= vbCrLf

            Text &= Anwendung.Translate("Schutzorgan: Leiterz./Pole (mehrdeutig)")

        End If

        ' When no flag listed above is set, including FehlerStatus = 0, the raw numeric value is
        ' shown after "Unbekannter Fehler". A new flag without its own block here would end up in
        ' this text.
        If String.IsNullOrEmpty(Text) Then
            Text = Anwendung.Translate("Unbekannter Fehler") & " " & Objekt.FehlerStatus
        End If

        Return Text

    End Function

    ''' <summary>
    ''' Converts the object's status into display text. Only the Fehler status goes into detail,
    ''' through FehlerText, and any unlisted status gives "unbekannt".
    ''' </summary>
    Public Shared Function StatusText(Objekt As clsObjekt) As String

        Select Case Objekt.Status

            Case clsDef.enmObjektStatus.ok
                Return Anwendung.Translate("Ok")
            Case clsDef.enmObjektStatus.Undefiniert
                ' For a Leitung, an undefined status is shown as an empty string rather than
                ' "undefiniert".
                If Objekt.ClassID = clsDef.enmClassID.Leitung Then
                    Return ""
                Else
                    Return Anwendung.Translate("undefiniert")
                End If

            Case clsDef.enmObjektStatus.Geprueft
                Return Anwendung.Translate("geprüft")

            Case clsDef.enmObjektStatus.Ueberstrom_ok_Verbraucher
                Return Anwendung.Translate("ok (Verbraucher-Prüfung)")

            Case clsDef.enmObjektStatus.Keine_Pruefung
                Return Anwendung.Translate("Keine Prüfung")

            Case clsDef.enmObjektStatus.Fehler

                Return FehlerText(Objekt)

            Case Else
                Return Anwendung.Translate("unbekannt")

        End Select

    End Function

    ''' <summary>
    ''' This and the following error-text properties fill the {0} placeholder of a translated
    ''' message with ClassIDName. An unlisted class therefore appears as "????" in the message.
    ''' </summary>
    Public Shared ReadOnly Property ConnectErrorText(ClassID As clsDef.enmClassID) As String
        Get
            Return Anwendung.Translate("Anschluss des Objekts {0} nicht möglich", ClassIDName(ClassID))
        End Get
    End Property

    Public Shared ReadOnly Property CreateObjectErrorText(ClassID As clsDef.enmClassID) As String
        Get
            Return Anwendung.Translate("Objekt {0} konnte nicht erstellt werden", ClassIDName(ClassID))
        End Get
    End Property

    Public Shared ReadOnly Property DisconnectErrorText(ClassID As clsDef.enmClassID) As String
        Get
            Return Anwendung.Translate("Objekt {0} konnten nicht getrennt werden", ClassIDName(ClassID))
        End Get
    End Property

    Public Shared ReadOnly Property DeleteObjectErrorText(ClassID As clsDef.enmClassID) As String
        Get
            Return Anwendung.Translate("Objekt {0} konnte nicht gelöscht werden", ClassIDName(ClassID))
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as the properties above, for errors raised while copying a sub-network that
    ''' hangs from the object.
    ''' </summary>
    Public Shared ReadOnly Property CopyTreeErrorText(ClassID As clsDef.enmClassID) As String
        Get
            Return Anwendung.Translate("Fehler beim Kopieren des Teilnetzes zum Objekt {0}", ClassIDName(ClassID))

        End Get
    End Property

End Class
