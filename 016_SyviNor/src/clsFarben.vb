' Converts WPF colours between byte RGB, a linear XYZ-style space (CIE_Color) and Lab (Lab_Color),
' and builds colour scales, midpoints, distances and random colours on top of those conversions.
' RGB_to_CIE and CIE_to_RGB are the only conversions between RGB and the other spaces. Lab is
' always reached through CIE via CIE_to_Lab and Lab_to_CIE, which normalise against
' RGB_to_CIE(Colors.White), recomputed on each call. The scale and midpoint functions interpolate
' in the chosen space and convert back, with CIE_to_RGB clamping each channel. The NeueFarbe
' overloads draw candidates through SucheZufallsFarbe, which filters ZufallsFarbe output by
' Luminanz, and compare them with the FarbenAbstand overload that matches the list type.
Imports System.Windows.Media

''' <summary>
''' All members are Shared and the class keeps no state beyond its constants, so it is used without
''' instances.
''' </summary>
Public Class clsFarben
    ' Wichtungsfaktoren für den Luminanzwert einer Farbe
    Const LuminanzRed As Single = 0.3
    ''' <summary>
    ''' The three weights sum to 1.0, so white (255,255,255) gives exactly 1 from Luminanz.
    ''' </summary>
    Const LuminanzGreen As Single = 0.59
    Const LuminanzBlue As Single = 0.11

    ' CIE 1931 Farbraum
    Public Structure CIE_Color
        ''' <summary>
        ''' Components are on the scale RGB_to_CIE produces; white maps to X 0.952, Y 0.999, Z
        ''' 1.088.
        ''' </summary>
        Public X As Single
        Public Y As Single
        Public Z As Single
    End Structure
    ' Lab-Farbraum
    Public Structure Lab_Color
        ''' <summary>
        ''' Under CIE_to_Lab, L runs from about 0 for black to 100 for white, and a and b are 0 for
        ''' every grey.
        ''' </summary>
        Public L As Single
        Public a As Single
        Public b As Single
    End Structure


    ''' <summary>
    ''' Applies a fixed 3x3 matrix directly to the 0–255 byte channels, with no gamma step, and
    ''' divides by 255. White gives (0.952, 0.999, 1.088), which is the white reference that the Lab
    ''' conversions divide by.
    ''' </summary>
    Public Shared Function RGB_to_CIE(ByVal F As Color) As CIE_Color
        Try
            Dim Ret As CIE_Color
            Ret.X = (0.478 * F.R + 0.299 * F.G + 0.175 * F.B) / 255
            Ret.Y = (0.263 * F.R + 0.655 * F.G + 0.081 * F.B) / 255
            Ret.Z = (0.02 * F.R + 0.16 * F.G + 0.908 * F.B) / 255
            Return Ret
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Function

    ''' <summary>Konvertiert eine Farbe vom CIE1931-Format in das RGB-Farbformat</summary>
    Public Shared Function CIE_to_RGB(ByVal CIE As CIE_Color) As Color
        Try
            ' Applies the reverse matrix, clamps each channel to [0, 1] with Normzahl and scales
            ' it by 255, so out-of-range XYZ becomes 0 or 255 and does not overflow the Byte
            ' conversion. Alpha is always 255.
            Return Color.FromArgb(255, 255 * Normzahl(2.741 * CIE.X - 1.147 * CIE.Y - 0.426 * CIE.Z), 255 * Normzahl(-1.118 * CIE.X + 2.028 * CIE.Y + 0.034 * CIE.Z), 255 * Normzahl(0.137 * CIE.X - 0.332 * CIE.Y + 1.105 * CIE.Z))
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Function

    Public Shared Function Lab_to_CIE(ByVal Lab As Lab_Color) As CIE_Color
        Try
            Dim Ret As CIE_Color
            Dim WhiteRef As CIE_Color = RGB_to_CIE(Colors.White)
            ' Inverts CIE_to_Lab. t0 is f(Y/Yn), and a/500 and b/200 shift it to f(X/Xn) and
            ' f(Z/Zn). FktInv undoes f, and the result is scaled by the white reference. Example:
            ' L = 100 and a = b = 0 give t0 = 1, so the output equals white (0.952, 0.999, 1.088).
            Dim t0 As Double = (Lab.L + 16) / 116
            Ret.Y = FktInv(t0) * WhiteRef.Y
            Ret.X = FktInv(t0 + Lab.a / 500) * WhiteRef.X
            Ret.Z = FktInv(t0 - Lab.b / 200) * WhiteRef.Z
            Return Ret
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Function

    Public Shared Function CIE_to_Lab(ByVal CIE As CIE_Color) As Lab_Color
        Try
            Dim Ret As Lab_Color
            Dim WhiteRef As CIE_Color = RGB_to_CIE(Colors.White)
            ' Dividing by the white reference makes any grey (g,g,g) give the same ratio g/255 on
            ' all three axes, so a and b are 0. White gives L = 100. Black gives L ≈ 0.008,
            ' because Fkt(0) = 0.138.
            Dim X As Double = Fkt(CIE.X / WhiteRef.X)
            Dim Y As Double = Fkt(CIE.Y / WhiteRef.Y)
            Dim Z As Double = Fkt(CIE.Z / WhiteRef.Z)
            Ret.L = 116 * Y - 16
            Ret.a = 500 * (X - Y)
            Ret.b = 200 * (Y - Z)
            Return Ret
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Function
    ''' <summary>
    ''' Takes the cube root above 0.008856 and otherwise uses the linear segment 7.787x + 0.138.
    ''' Both give about 0.207 at the threshold, so the curve is continuous.
    ''' </summary>
    Private Shared Function Fkt(ByVal x As Double) As Double
        If x > 0.008856 Then
            Return x ^ (1 / 3)
        Else
            Return 7.787 * x + 0.138
        End If
    End Function

    ''' <summary>
    ''' Inverse of Fkt: it cubes above 0.206893, which is Fkt's value at its threshold, and
    ''' otherwise undoes the linear segment. Example: 0.5 gives 0.125, and 0.1 gives about -0.0049.
    ''' </summary>
    Private Shared Function FktInv(ByVal x As Double) As Double
        If x > 0.206893 Then
            Return x ^ 3
        Else
            Return (x - 0.138) / 7.787
        End If
    End Function

    ' ''' <summary>Berechnet eine Farbskala in RGB-Farben auf der direkten Verbindung zwischen zwei Farben </summary>
    ' ''' <param name="Min">Die Anfangsfarbe der Skala</param>
    ' ''' <param name="Max">Die Endfarbe der Skala</param> 
    ' ''' <param name="Anzahl">Die Anzahl der Farben in der berechneten Skala. Dieser Parameter muss größer als 1 sein</param>
    ' ''' <returns>Skala: Die berechnete Farbliste</returns>
    Public Shared Function RGB_Farbskala(ByVal Min As Color, ByVal Max As Color, ByVal Anzahl As Integer, ByRef Skala As List(Of Color)) As Boolean
        Try
            Dim CIE1 As Color = Min
            Dim CIE2 As Color = Max
            Dim FNew As Color
            ' This is the step between positions. With Anzahl = 3 it is 0.5, so the fractions are
            ' 0, 0.5 and 1 and both endpoints are included.
            Dim FracWert As Double = 1 / (Anzahl - 1)
            Dim Frac As Double

            ' Skala must be an existing list; any previous contents are replaced.
            Skala.Clear()
            For i = 0 To Anzahl - 1
                Frac = i * FracWert
                ' CInt widens the channels so that Max below Min gives a negative difference
                ' instead of a Byte overflow. The Double is rounded back to Byte and alpha is
                ' forced to 255. Example: black to white at Frac 0.5 gives 127.5, which is stored
                ' as 128.
                FNew = Color.FromArgb(255, CIE1.R + (CInt(CIE2.R) - CIE1.R) * Frac, CIE1.G + (CInt(CIE2.G) - CIE1.G) * Frac, CIE1.B + (CInt(CIE2.B) - CIE1.B) * Frac)
                Skala.Add(FNew)
            Next


            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function
    ' ''' <summary>Berechnet eine Farbskala in CIE-Farben auf der direkten Verbindung zwischen zwei Farben </summary>
    ' ''' <param name="Min">Die Anfangsfarbe der Skala</param>
    ' ''' <param name="Max">Die Endfarbe der Skala</param> 
    ' ''' <param name="Anzahl">Die Anzahl der Farben in der berechneten Skala. Dieser Parameter muss größer als 1 sein</param>
    ' ''' <returns>Skala: Die berechnete Farbliste</returns>
    Public Shared Function CIE_Farbskala(ByVal Min As Color, ByVal Max As Color, ByVal Anzahl As Integer, ByRef Skala As List(Of Color)) As Boolean
        Try
            ' Each endpoint is converted once. Each step interpolates X, Y and Z with the same
            ' fractions as RGB_Farbskala and goes back through CIE_to_RGB, so results are clamped
            ' and opaque.
            Dim CIE1 As CIE_Color = RGB_to_CIE(Min)
            Dim CIE2 As CIE_Color = RGB_to_CIE(Max)
            Dim CIENew As CIE_Color
            Dim FracWert As Double = 1 / (Anzahl - 1)
            Dim Frac As Double

            Skala.Clear()
            For i = 0 To Anzahl - 1
                Frac = i * FracWert
                CIENew.X = CIE1.X + (CIE2.X - CIE1.X) * Frac
                CIENew.Y = CIE1.Y + (CIE2.Y - CIE1.Y) * Frac
                CIENew.Z = CIE1.Z + (CIE2.Z - CIE1.Z) * Frac
                Skala.Add(CIE_to_RGB(CIENew))
            Next

            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function
    ''' <summary>Berechnet eine Farbskala in LAB-Farben auf der direkten Verbindung zwischen zwei Farben </summary>
    Public Shared Function Lab_Farbskala(ByVal Min As Color, ByVal Max As Color, ByVal Anzahl As Integer, ByRef Skala As List(Of Color), ByRef FarbDiff As Single) As Boolean
        Try
            ' The endpoints go RGB → CIE → Lab once, and each step goes Lab → CIE → RGB.
            Dim CIELabMin As Lab_Color = CIE_to_Lab(RGB_to_CIE(Min))
            Dim CIELabMax As Lab_Color = CIE_to_Lab(RGB_to_CIE(Max))
            Dim LabNew As Lab_Color
            Dim FracWert As Double = 1 / (Anzahl - 1)
            Dim Frac As Double
            Dim FracStart As Double
            Dim FracNorm As Double
            Dim FNew As Color

            Skala.Clear()
            For i = 0 To Anzahl - 1
                FracStart = i * FracWert
                ' Both branches reduce to Frac = FracStart: 0.75 gives 0.5 × (1 + 0.5) = 0.75, and
                ' 0.25 gives 0.5 × 0.5 = 0.25. L, a and b are therefore interpolated linearly.
                If FracStart > 0.5 Then
                    Frac = 0.5 * (1 + 2 * (FracStart - 0.5))
                Else
                    Frac = 0.5 * (1 - 2 * (0.5 - FracStart))
                End If
                FracNorm = Frac
                LabNew.L = CIELabMin.L + (CIELabMax.L - CIELabMin.L) * FracNorm
                LabNew.a = CIELabMin.a + (CIELabMax.a - CIELabMin.a) * FracNorm
                LabNew.b = CIELabMin.b + (CIELabMax.b - CIELabMin.b) * FracNorm
                FNew = CIE_to_RGB(Lab_to_CIE(LabNew))
                Skala.Add(FNew)
            Next

            ' FarbDiff is the Lab distance between neighbouring entries, which is the endpoint
            ' distance divided by Anzahl - 1. It is computed from the Lab values, not from the
            ' rounded RGB output. Example: black to white with Anzahl = 5 gives about 25.
            FarbDiff = Math.Sqrt(((CIELabMax.L - CIELabMin.L) * FracWert) ^ 2 + _
                                ((CIELabMax.a - CIELabMin.a) * FracWert) ^ 2 + _
                                ((CIELabMax.b - CIELabMin.b) * FracWert) ^ 2)

            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>Berechnet eine Verlaufsfarbe in LAB-Farben zwischen 2 Farben</summary>
    ''' <returns>Die Farbe, die dem Mittelwert der beiden Farben am nähesten kommt</returns>
    Public Shared Function FarbMittelwert_Lab(ByVal F1 As Color, ByVal F2 As Color) As Color
        Try
            ' Averaging in Lab is not the same as averaging in RGB. Black and white average to L ≈
            ' 50, which maps back to Y ≈ 0.18 of white, far darker than the RGB midpoint.
            Dim CIELabMin As Lab_Color = CIE_to_Lab(RGB_to_CIE(F1))
            Dim CIELabMax As Lab_Color = CIE_to_Lab(RGB_to_CIE(F2))
            Dim LabNew As Lab_Color

            LabNew.L = (CIELabMin.L + CIELabMax.L) / 2
            LabNew.a = (CIELabMin.a + CIELabMax.a) / 2
            LabNew.b = (CIELabMin.b + CIELabMax.b) / 2
            Return CIE_to_RGB(Lab_to_CIE(LabNew))

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Function

    ''' <summary>Berechnet eine Verlaufsfarbe in CIE-Farben zwischen 2 Farben</summary>
    ''' <returns>Die Farbe, die dem Mittelwert der beiden Farben am nähesten kommt</returns>
    Public Shared Function FarbMittelwert_CIE(ByVal F1 As Color, ByVal F2 As Color) As Color
        Try
            ' RGB_to_CIE is linear in the byte values and CIE_to_RGB's matrix is close to its
            ' inverse, so the result lies near the RGB midpoint apart from rounding and clamping.
            Dim CIE1 As CIE_Color = RGB_to_CIE(F1)
            Dim CIE2 As CIE_Color = RGB_to_CIE(F2)
            Dim CIENew As CIE_Color

            CIENew.X = (CIE1.X + CIE2.X) / 2
            CIENew.Y = (CIE1.Y + CIE2.Y) / 2
            CIENew.Z = (CIE1.Z + CIE2.Z) / 2
            Return CIE_to_RGB(CIENew)

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Function

    ''' <summary>Berechnet eine Verlaufsfarbe in RGB-Farben zwischen 2 Farben</summary>
    ''' <returns>Die Farbe, die dem Mittelwert der beiden Farben am nähesten kommt</returns>
    Public Shared Function FarbMittelwert_RGB(ByVal F1 As Color, ByVal F2 As Color) As Color
        Try
            ' CInt makes the sum (up to 510) an Integer instead of a Byte. The / yields a Double
            ' that is rounded to Byte, so 0 and 255 give 127.5, stored as 128. Alpha is fixed at
            ' 255.
            Return Color.FromArgb(255, (CInt(F1.R) + F2.R) / 2, (CInt(F1.G) + F2.G) / 2, (CInt(F1.B) + F2.B) / 2)

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Function


    ''' <summary>Berechnet den Luminanzwert einer Farbe auf Basis einer [0, 1]-Skala.
    ''' 0 = schwarz; 1 = weiß; 0.5 = dunkelgrau</summary>
    ''' <remarks>Die Berechnung des Luminanzwerts erfolgt auf Basis der RGB-Farben. Ein stark farbiger oder spektraler 
    ''' Farbverlauf kann daher einen deutlich verschiedenen Mittelwert der Luminanz haben, als dies bei CIE- bzw. Lab-Farbwerten
    ''' der Fall ist.</remarks>
    Public Shared Function Luminanz(ByVal F As Color) As Single
        ' Alpha is ignored. Pure green (0,255,0) gives 0.59 and pure blue gives 0.11.
        Return (F.R * LuminanzRed + F.G * LuminanzGreen + F.B * LuminanzBlue) / 255
    End Function

    ''' <summary>
    ''' Returns the first random colour whose Luminanz lies within [minLuminanz, maxLuminanz], with
    ''' both bounds inclusive. The loop runs 0 To AnzahlZufallsSuche, so there are up to
    ''' AnzahlZufallsSuche + 1 draws (101 when NeueFarbe passes 100).
    ''' </summary>
    Private Shared Function SucheZufallsFarbe(ByVal minLuminanz As Single, ByVal maxLuminanz As Single, ByVal Alpha As Byte, ByVal AnzahlZufallsSuche As Integer) As Color
        ' Such-Disassedings-Algo
        Dim Farbe As Color, Lum As Single, Fehler As Single
        Dim FarbeMinFehler As Color = Nothing
        ' Fehler is the negative distance to the band, so a larger value is closer, and starting
        ' at -Single.MaxValue ensures the first miss is recorded. Example with band 0.4–0.6:
        ' luminance 0.35 scores -0.05 and 0.7 scores -0.1, so the 0.35 colour is kept.
        Dim MinFehler As Single = -1 * Single.MaxValue

        ' An inverted band returns black at once, and so does a band whose bounds are equal.
        If minLuminanz >= maxLuminanz Then Return Colors.Black

        For i = 0 To AnzahlZufallsSuche
            Farbe = ZufallsFarbe(Alpha)
            Lum = Luminanz(Farbe)
            If Lum < minLuminanz Then
                Fehler = Lum - minLuminanz
            ElseIf Lum > maxLuminanz Then
                Fehler = maxLuminanz - Lum
            Else
                Return Farbe
            End If
            If Fehler > MinFehler Then
                MinFehler = Fehler
                FarbeMinFehler = Farbe
            End If
        Next
        ' If no draw hit the band, a warning is logged and the closest miss is returned instead.
        AppError.WriteWarning("Keine geeignete Zufallsfarbe gefunden in 'clsFarben.SucheZufallsfarbe'")
        Return FarbeMinFehler
    End Function

    ''' <summary>
    ''' From AnzahlVersuche candidates in the luminance band, picks the one whose nearest XYZ
    ''' distance to any entry of FarbenListe is largest. It appends that candidate's CIE value to
    ''' the list and returns its RGB colour. With an empty list every candidate scores 1000000, so
    ''' the first one wins, because later ties are not strictly greater.
    ''' </summary>
    Public Shared Function NeueFarbe(ByVal minLuminanz As Single, ByVal maxLuminanz As Single, ByVal Alpha As Byte, ByRef FarbenListe As List(Of CIE_Color), Optional ByVal AnzahlVersuche As Integer = 0) As Color
        ' Maximiert die Distanz zwischen einer neuen Farbe und einer Liste von Farben

        If AnzahlVersuche = 0 Then
            ' The default attempt count grows with the list. Count 0 gives 1, Count 4 gives 4 + 1
            ' + 200 = 205, and Count 10 gives 10 + 1 + 300 = 311.
            AnzahlVersuche = FarbenListe.Count + 1 + CInt(Math.Sqrt(FarbenListe.Count)) * 100
        End If

        Dim mFarbe As Color
        Dim mFarbeCIE As CIE_Color
        Dim Abstand As Single, MinAbstand As Single
        Dim mMinAbstand As Single = 0.0
        Dim ZielFarbe As Color
        For i = 1 To AnzahlVersuche
            mFarbe = SucheZufallsFarbe(minLuminanz, maxLuminanz, Alpha, 100)
            mFarbeCIE = RGB_to_CIE(mFarbe)
            MinAbstand = 1000000
            For Each Farbe In FarbenListe
                Abstand = FarbenAbstand(Farbe, mFarbeCIE)
                ' A candidate closer to some entry than the best score so far cannot win, so its
                ' scan stops with a score of 0.
                If Abstand < mMinAbstand Then
                    MinAbstand = 0
                    Exit For
                ElseIf Abstand < MinAbstand Then
                    MinAbstand = Abstand
                End If
            Next
            ' The comparison is strict, so a candidate scoring 0, such as an exact duplicate of an
            ' entry, is never taken. If no candidate scores above 0, ZielFarbe keeps its default
            ' Color value.
            If MinAbstand > mMinAbstand Then
                mMinAbstand = MinAbstand
                ZielFarbe = mFarbe
            End If
        Next

        ' The list is changed in place, so repeated calls keep spreading new colours away from all
        ' earlier ones.
        FarbenListe.Add(RGB_to_CIE(ZielFarbe))
        Return ZielFarbe
    End Function
    ''' <summary>
    ''' This is the same search with Euclidean distance in 0–255 RGB units, and the chosen Color
    ''' itself is appended.
    ''' </summary>
    Public Shared Function NeueFarbe(ByVal minLuminanz As Single, ByVal maxLuminanz As Single, ByVal Alpha As Byte, ByRef FarbenListe As List(Of Color), Optional ByVal AnzahlVersuche As Integer = 0) As Color
        ' Maximiert die Distanz zwischen einer neuen Farbe und einer Liste von Farben

        If AnzahlVersuche = 0 Then
            AnzahlVersuche = FarbenListe.Count + 1 + CInt(Math.Sqrt(FarbenListe.Count)) * 100
        End If


        Dim mFarbe As Color
        Dim Abstand As Single, MinAbstand As Single
        Dim mMinAbstand As Single = 0.0
        Dim ZielFarbe As Color
        For i = 1 To AnzahlVersuche
            mFarbe = SucheZufallsFarbe(minLuminanz, maxLuminanz, Alpha, 100)
            MinAbstand = 1000000
            For Each Farbe In FarbenListe
                Abstand = FarbenAbstand(Farbe, mFarbe)
                If Abstand < mMinAbstand Then
                    MinAbstand = 0
                    Exit For
                ElseIf Abstand < MinAbstand Then
                    MinAbstand = Abstand
                End If
            Next
            If MinAbstand > mMinAbstand Then
                mMinAbstand = MinAbstand
                ZielFarbe = mFarbe
            End If
        Next

        FarbenListe.Add(ZielFarbe)
        Return ZielFarbe
    End Function
    ''' <summary>
    ''' This is the same search measured in Lab, which the list also stores; each candidate goes RGB
    ''' → CIE → Lab before comparison.
    ''' </summary>
    Public Shared Function NeueFarbe(ByVal minLuminanz As Single, ByVal maxLuminanz As Single, ByVal Alpha As Byte, ByRef FarbenListe As List(Of Lab_Color), Optional ByVal AnzahlVersuche As Integer = 0) As Color
        ' Maximiert die Distanz zwischen einer neuen Farbe und einer Liste von Farben

        If AnzahlVersuche = 0 Then
            AnzahlVersuche = FarbenListe.Count + 1 + CInt(Math.Sqrt(FarbenListe.Count)) * 100
        End If


        Dim mFarbe As Color
        Dim mFarbeCIE As Lab_Color
        Dim Abstand As Single, MinAbstand As Single
        Dim mMinAbstand As Single = 0.0
        Dim ZielFarbe As Color
        For i = 1 To AnzahlVersuche
            mFarbe = SucheZufallsFarbe(minLuminanz, maxLuminanz, Alpha, 100)
            mFarbeCIE = CIE_to_Lab(RGB_to_CIE(mFarbe))
            MinAbstand = 1000000
            For Each Farbe In FarbenListe
                Abstand = FarbenAbstand(Farbe, mFarbeCIE)
                If Abstand < mMinAbstand Then
                    MinAbstand = 0
                    Exit For
                ElseIf Abstand < MinAbstand Then
                    MinAbstand = Abstand
                End If
            Next
            If MinAbstand > mMinAbstand Then
                mMinAbstand = MinAbstand
                ZielFarbe = mFarbe
            End If
        Next

        FarbenListe.Add(CIE_to_Lab(RGB_to_CIE(ZielFarbe)))
        Return ZielFarbe
    End Function


    ''' <summary>Berechnet den Abstand zweier Farbwerte</summary>
    ''' <returns>Der Abstand zwischen den beiden RGB-Farben</returns>
    Public Shared Function FarbenAbstand(ByVal F1 As Color, ByVal F2 As Color) As Single
        ' Converting to Single before subtracting avoids Byte underflow. Black to white gives √(3
        ' × 255²) ≈ 441.7.
        Return Math.Sqrt((CSng(F1.R) - CSng(F2.R)) ^ 2 + (CSng(F1.G) - CSng(F2.G)) ^ 2 + (CSng(F1.B) - CSng(F2.B)) ^ 2)
    End Function
    ''' <summary>Berechnet den Abstand zweier Farbwerte</summary>
    ''' <returns>Der Abstand zwischen den beiden CIE1931-Farbwerten</returns>
    Public Shared Function FarbenAbstand(ByVal F1 As CIE_Color, ByVal F2 As CIE_Color) As Single
        ' Uses RGB_to_CIE units, so black to white is about 1.76.
        Return Math.Sqrt((F1.X - F2.X) ^ 2 + (F1.Y - F2.Y) ^ 2 + (F1.Z - F2.Z) ^ 2)
    End Function
    ''' <summary>Berechnet den Abstand zweier Farbwerte</summary>
    ''' <returns>Der Abstand zwischen den beiden Lab-Farbwerten</returns>
    Public Shared Function FarbenAbstand(ByVal F1 As Lab_Color, ByVal F2 As Lab_Color) As Single
        ' Black to white is about 100, since only L differs.
        Return Math.Sqrt((F1.L - F2.L) ^ 2 + (F1.a - F2.a) ^ 2 + (F1.b - F2.b) ^ 2)
    End Function

    Public Shared Function ZufallsFarbe(ByVal Alpha As Byte) As Color
        ' Every channel uses the full byte range.
        Return ZufallsFarbe(0, 255, Alpha)
    End Function
    Public Shared Function ZufallsFarbe(ByVal minValue As Byte, ByVal maxValue As Byte, ByVal Alpha As Byte) As Color
        ' Each channel is drawn separately with the same bounds, and Alpha is passed through
        ' unchanged.
        Dim R As Byte = Zufall.IRnd(minValue, maxValue)
        Dim G As Byte = Zufall.IRnd(minValue, maxValue)
        Dim B As Byte = Zufall.IRnd(minValue, maxValue)
        Return Color.FromArgb(Alpha, R, G, B)
    End Function


    ''' <summary>
    ''' Clamps into [0, 1] for CIE_to_RGB: -0.2 becomes 0, 1.3 becomes 1, and 0.4 stays 0.4.
    ''' </summary>
    Private Shared Function Normzahl(ByVal S As Double) As Double
        If S <= 0 Then Return 0
        If S >= 1 Then Return 1
        Return S
    End Function

End Class
