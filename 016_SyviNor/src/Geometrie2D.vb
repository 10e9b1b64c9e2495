' Provides plane geometry for vectors, axis-aligned ellipses, lines in the form a*x + b*y + c = 0
' and ring sectors of ellipses, plus angle helpers that work in radians and convert to degrees
' through Radian. Vektor2D caches its length and polar angle, and its vector-producing operators
' go through XY_to_V so the caches match x and y. Line–ellipse intersection is the central
' routine. Ellipse2D.Punkt, the EllipsenSektor constructor and EllipsenSektorStauchen each build a
' line through a point and keep the intersection nearest a reference point. Several functions
' signal failure by returning the structure's default value, which callers detect through IsNull.
Option Strict On

Public Class Geometrie2D

    ''' <summary>Konstante zur Umrechnung zwischen Radian und Degree</summary>
    Public Shared Radian As Double = 180 / Math.PI


    ''' <summary>
    ''' Determinant threshold in GeradenSchnittpunkt below which two lines count as parallel. It is
    ''' absolute, so it does not scale with the size of the coefficients.
    ''' </summary>
    Private Const MIN_ABSOLUTBETRAG As Double = 1.0E-100
    ''' <summary>Toleranz für die Abweichung einer Zahl von 0</summary>
    ''' <remarks>[1e-50]</remarks>
    Public Shared MIN_BETRAG As Double = 1.0E-50


    ''' <summary>Berechnet die Entfernung zweier Punkte in der Ebene</summary>
    ''' <remarks>Aufruf über <code>Abstand(Punkt1,Punkt2)</code></remarks>
    Public Shared Function Abstand(ByVal v1 As Vektor2D, ByVal v2 As Vektor2D) As Double
        Return (v1 - v2).Betrag
    End Function


    '''' WINKEL '''''


    ''' <summary>Berechnet die kürzeste Windungsrichtung und Winkelgröße, um von Winkel "Beta" zu Winkel "Alpha" zu kommen (Beta => Alpha)</summary>
    ''' <param name="Alpha">Endwinkel</param>
    ''' <param name="Beta">Startwinkel</param>
    ''' <returns>Winkel in Radian</returns>
    ''' <remarks>Gibt einen Winkel zwischen -Pi und Pi zurück</remarks>
    Public Shared Function WinkelDiff(ByVal Alpha As Double, ByVal Beta As Double) As Double
        Dim Result, tmp As Double
        tmp = Alpha - Beta
        ' Each loop steps by a full turn, so an input of any size is folded into (-Pi, Pi].
        ' Exactly Pi stays Pi and -Pi becomes Pi. Example: Alpha = 3*Pi/2 and Beta = 0 give
        ' 3*Pi/2, and one pass of the first loop gives -Pi/2, a quarter turn clockwise.
        Do While tmp > Math.PI : tmp -= 2 * Math.PI : Loop
        Do While tmp <= -Math.PI : tmp += 2 * Math.PI : Loop
        Result = tmp
        Return Result
    End Function

    ''' <summary>Berechnet die kürzeste Windungsrichtung und Winkelgröße, um von Winkel "Beta" zu Winkel "Alpha" zu kommen (Beta => Alpha)</summary>
    ''' <param name="Alpha">Endwinkel</param>
    ''' <param name="Beta">Startwinkel</param>
    ''' <returns>Winkel in Grad</returns>
    ''' <remarks>Gibt einen Winkel zwischen -180 und 180 Grad zurück</remarks>
    Public Shared Function WinkelDiffDeg(ByVal Alpha As Double, ByVal Beta As Double) As Double
        Dim Result, tmp As Double
        tmp = Alpha - Beta
        ' Same folding in degrees, into (-180, 180]. Example: Alpha = 10 and Beta = 350 give -340,
        ' and one pass of the second loop gives 20.
        Do While tmp > 180 : tmp -= 360 : Loop
        Do While tmp <= -180 : tmp += 360 : Loop
        Result = tmp
        Return Result
    End Function

    ''' <summary>Berechnet die Summe zweier Winkel (Bogenmaß)</summary>
    ''' <param name="Alpha">Startwinkel</param>
    ''' <param name="Beta">zu addierender Winkel</param>
    ''' <returns>Winkelsumme als Bogenmaß (-Pi <![CDATA[<]]> Result <![CDATA[<=]]> Pi)</returns>
    Public Shared Function WinkelSumme(ByVal Alpha As Double, ByVal Beta As Double) As Double
        Dim Result, tmp As Double
        tmp = Alpha + Beta
        ' Folded as in WinkelDiff. Example: Alpha = 3 and Beta = 1 give 4, which exceeds Pi and
        ' becomes 4 - 2*Pi, about -2.283.
        Do While tmp > Math.PI : tmp -= 2 * Math.PI : Loop
        Do While tmp <= -Math.PI : tmp += 2 * Math.PI : Loop
        Result = tmp
        Return Result
    End Function

    ''' <summary>
    ''' Rotates about the origin with the standard rotation matrix, counterclockwise for a positive
    ''' angle in radians. Example: (1, 0) rotated by Pi/2 gives (0, 1), up to rounding in Math.Cos.
    ''' </summary>
    Public Shared Function Drehung(ByVal Ausgangspunkt As Vektor2D, ByVal Drehwinkel As Double) As Vektor2D
        Dim xtmp As Double = Math.Cos(Drehwinkel)
        Dim ytmp As Double = Math.Sin(Drehwinkel)
        Dim nuX As Double = Ausgangspunkt.x * xtmp - Ausgangspunkt.y * ytmp
        Dim nuY As Double = Ausgangspunkt.x * ytmp + Ausgangspunkt.y * xtmp
        Dim result As Vektor2D
        result.XY_to_V(nuX, nuY)
        Return result
    End Function

    ''' <summary>
    ''' Turns v a quarter turn counterclockwise through (-y, x), then sets its length to Betrag
    ''' through VektorScale. Example: v = (3, 0) with Betrag = 2 gives (0, 3) and then (0, 2). A
    ''' negative Betrag points the result the other way, and a zero v gives the zero vector.
    ''' </summary>
    Public Shared Function Senkrecht(ByVal v As Vektor2D, ByVal Betrag As Double) As Vektor2D
        Dim result As Vektor2D
        result.XY_to_V(-v.y, v.x)
        Return VektorScale(result, Betrag)
    End Function


    ''' <summary>
    ''' Keeps the direction of v1 and sets its length to NewLength; a negative NewLength reverses
    ''' the direction. A zero-length v1 skips the branch and returns the default all-zero vector.
    ''' Example: (3, 4) with NewLength 10 gives factor 2 and (6, 8).
    ''' </summary>
    Public Shared Function VektorScale(ByVal v1 As Vektor2D, ByVal NewLength As Double) As Vektor2D
        Dim tmp As Double
        Dim result As Vektor2D
        If v1.Betrag > 0 Then
            tmp = NewLength / v1.Betrag
            result.XY_to_V(tmp * v1.x, tmp * v1.y)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gives Ausgangspunkt in a frame whose origin is Verschiebung and whose axes are turned by
    ''' Drehwinkel. It shifts first and then rotates by -Drehwinkel, the inverse of Drehung.
    ''' Example: point (1, 1), shift (1, 0) and angle Pi/2: the difference (0, 1) becomes (1, 0).
    ''' </summary>
    Public Shared Function VerschiebungDrehung(ByVal Ausgangspunkt As Vektor2D, ByVal Verschiebung As Vektor2D, ByVal Drehwinkel As Double) As Vektor2D
        Dim xtmp As Double = Math.Cos(Drehwinkel)
        Dim ytmp As Double = Math.Sin(Drehwinkel)
        Dim nuX As Double = (Ausgangspunkt.x - Verschiebung.x) * xtmp + (Ausgangspunkt.y - Verschiebung.y) * ytmp
        Dim nuY As Double = -(Ausgangspunkt.x - Verschiebung.x) * ytmp + (Ausgangspunkt.y - Verschiebung.y) * xtmp
        Dim result As Vektor2D
        result.XY_to_V(nuX, nuY)
        Return result
    End Function

    ''' <summary>
    ''' Signed turn from the polar angle of v1 to that of v2. Angles from XY_to_V lie in [-Pi, Pi),
    ''' so the raw difference lies in (-2*Pi, 2*Pi) and one correction is enough. Unlike WinkelDiff,
    ''' a difference of exactly -Pi is kept. Example: v1 at 170 degrees and v2 at -170 degrees give
    ''' a raw -340 degrees, corrected to the radian value of +20 degrees.
    ''' </summary>
    Public Shared Function WinkelAenderung(ByVal v1 As Vektor2D, ByVal v2 As Vektor2D) As Double
        Dim Diff As Double = v2.Winkel - v1.Winkel
        If Diff > Math.PI Then
            WinkelAenderung = Diff - 2 * Math.PI
        ElseIf Diff < -Math.PI Then
            WinkelAenderung = Diff + 2 * Math.PI
        Else
            WinkelAenderung = Diff
        End If
    End Function

    '''' GERADEN+Ellipse '''''

    Public Shared Function EllipsenWinkelTransform(ByVal Ellipse As Ellipse2D, ByVal UmlaufParameterRad As Double) As Double
        ' Turns the ellipse parameter t of the point (a*cos t, b*sin t) into the polar angle of
        ' that point seen from the center. Example: a = 2, b = 1 and t = Pi/4 give (1.414, 0.707),
        ' whose polar angle is atan(0.5), about 0.464 rad.
        Dim v As Vektor2D
        v.XY_to_V(Ellipse.a * Math.Cos(UmlaufParameterRad), Ellipse.b * Math.Sin(UmlaufParameterRad))
        Return v.Winkel
    End Function

    Public Shared Function InEllipse(ByVal Punkt As Vektor2D, ByVal Ellipse As Ellipse2D) As Boolean
        'test ob punkt innerhalb Ellipse
        Dim v As Vektor2D = Punkt - Ellipse.Mitte
        ' An ellipse at the origin with both radii zero, such as a default Ellipse2D, contains no
        ' point, and the method returns before any division.
        If Ellipse.IsNull Then Return False
        Return ((v.x / Ellipse.a) ^ 2 + (v.y / Ellipse.b) ^ 2 <= 1)
    End Function

    ''' <summary>
    ''' Writes the line as p0 + t*rv, with rv the unit direction, and substitutes it into b²(x-xm)²
    ''' + a²(y-ym)² = a²b², which gives c1*t² + c2*t + c3 = 0. It returns False and leaves Schnitt1
    ''' and Schnitt2 untouched when c1 is zero or there is no real root.
    ''' </summary>
    Public Shared Function GeradeEllipsenSchnittpunkt(ByVal Gerade As Gerade2D, ByVal Ellipse As Ellipse2D, ByRef Schnitt1 As Vektor2D, ByRef Schnitt2 As Vektor2D) As Boolean
        Dim p, q, d, t1, t2 As Double
        Dim p0 As Vektor2D
        ' The base point comes from dividing by the larger of the two coefficients. That
        ' coefficient is nonzero unless both are zero, so Punkt_zu_y or Punkt_zu_x returns a real
        ' point on the line.
        If Math.Abs(Gerade.a) > Math.Abs(Gerade.b) Then
            p0 = Gerade.Punkt_zu_y(0)
        Else
            p0 = Gerade.Punkt_zu_x(0)
        End If
        Dim rv As Vektor2D = Gerade.Richtungvektor
        p = rv.x
        q = rv.y
        Dim c1, c2, c3, ta, tb As Double
        Dim a2 As Double = (Ellipse.a ^ 2)
        Dim b2 As Double = (Ellipse.b ^ 2)

        Dim MX As Double = p0.x - Ellipse.x
        Dim MY As Double = p0.y - Ellipse.y

        c1 = b2 * p * p + a2 * q * q
        c2 = 2 * b2 * MX * p + 2 * a2 * MY * q
        c3 = b2 * MX * MX + a2 * MY * MY - a2 * b2

        If c1 = 0 Then
            Return False
        End If

        ' Dividing by c1 gives the form t² + ta*t + tb = 0, whose roots are -ta/2 ± sqrt(ta²/4 -
        ' tb).
        ta = c2 / c1
        tb = c3 / c1

        d = ta ^ 2 / 4 - tb

        ' When d = 0 the line is a tangent and both points are equal. Since t1 <= t2, Schnitt1 is
        ' the intersection met first along rv. Example: the line through (-1, 0) and (1, 0) and
        ' the unit circle at the origin give p0 = (0, 0), rv = (-1, 0), c1 = 1, c2 = 0, c3 = -1
        ' and d = 1. Then t = -1 and 1, so Schnitt1 = (1, 0) and Schnitt2 = (-1, 0).
        If d >= 0 Then
            t1 = -ta / 2 - Math.Sqrt(d)
            t2 = -ta / 2 + Math.Sqrt(d)
            Schnitt1 = p0 + t1 * rv
            Schnitt2 = p0 + t2 * rv
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Finds the foot of the perpendicular from Punkt to the line: tt is the projection of Punkt -
    ''' p0 onto rv. Example: the line built from (-1, 0) and (1, 0) and Punkt (3, 5) give p0 = (0,
    ''' 0), rv = (-1, 0) and tt = -3, so the result is (3, 0).
    ''' </summary>
    Public Shared Function NaheGeradenPunkt(ByVal Gerade As Gerade2D, ByVal Punkt As Vektor2D) As Vektor2D
        Dim p0 As Vektor2D
        If Math.Abs(Gerade.a) > Math.Abs(Gerade.b) Then
            p0 = Gerade.Punkt_zu_y(0)
        Else
            p0 = Gerade.Punkt_zu_x(0)
        End If
        Dim rv As Vektor2D = Gerade.Richtungvektor
        ' A line with a = b = 0 has no direction, so the default zero vector is returned.
        If rv.IsNull Then Return Nothing

        Dim px, py, ax, ay, tt As Double
        px = p0.x : py = p0.y : ax = rv.x : ay = rv.y
        ' rv is already a unit vector, so the denominator is 1 up to rounding.
        tt = (ax * (Punkt.x - px) + ay * (Punkt.y - py)) / (ax ^ 2 + ay ^ 2)
        Dim result As Vektor2D
        result.XY_to_V(px + tt * ax, py + tt * ay)

        Return result
    End Function

    ''' <summary>
    ''' Returns the intersection closer to TestPunkt, and the first one (smaller t) on a tie. With
    ''' no intersection it returns the default zero vector, which callers test with IsNull. A
    ''' TestPunkt on a ray from the center selects the boundary point on that side of the center.
    ''' </summary>
    Public Shared Function GeradeEllipsenSchnittpunkt(ByVal Gerade As Gerade2D, ByVal Ellipse As Ellipse2D, ByVal TestPunkt As Vektor2D) As Vektor2D
        Dim p1, p2 As Vektor2D
        If GeradeEllipsenSchnittpunkt(Gerade, Ellipse, p1, p2) Then
            If Geometrie2D.Abstand(TestPunkt, p1) <= Geometrie2D.Abstand(TestPunkt, p2) Then
                Return p1
            Else : Return p2
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Solves a1*x + b1*y = -c1 and a2*x + b2*y = -c2 by Cramer's rule. Example: x - y = 0 as (1,
    ''' -1, 0) and x + y - 2 = 0 as (1, 1, -2) give det = 2, tx = 1 and ty = 1.
    ''' </summary>
    Public Shared Function GeradenSchnittpunkt(ByVal Gerade1 As Gerade2D, ByVal Gerade2 As Gerade2D, ByRef Schnittpunkt As Vektor2D) As Boolean
        Dim det, tx, ty As Double
        det = Gerade1.a * Gerade2.b - Gerade2.a * Gerade1.b
        ' Nearly parallel lines with det above the absolute threshold still give a point, possibly
        ' very far away. On the parallel branch Schnittpunkt is reset to the zero vector.
        If Math.Abs(det) < MIN_ABSOLUTBETRAG Then
            Schnittpunkt = Nothing : Return False 'die Geraden verlaufen parallel
        Else
            tx = (Gerade1.b * Gerade2.c - Gerade1.c * Gerade2.b) / det
            ty = (Gerade1.c * Gerade2.a - Gerade1.a * Gerade2.c) / det
            Schnittpunkt.XY_to_V(tx, ty) : Return True
        End If
    End Function

    ''' <summary>
    ''' Builds the parallel to Gerade through Punkt from Punkt and Punkt plus the unit direction. A
    ''' Gerade2D built from (v1, v2) has direction v1 - v2, so the new line's Richtungvektor points
    ''' opposite to Gerade's. A line with no direction gives two equal points and so a line whose
    ''' coefficients are all zero.
    ''' </summary>
    Public Shared Function GeradeDurchPunkt(ByVal Punkt As Vektor2D, ByVal Gerade As Gerade2D) As Gerade2D
        Dim p2 As Vektor2D = Punkt + Gerade.Richtungvektor
        Return New Gerade2D(Punkt, p2)
    End Function

    ''' <summary>Verkleinert einen EllipsenSektor um die angegebenen Abzüge an Außenbogen, Innenbogen und Seiten</summary>
    Public Shared Function EllipsenSektorStauchen(ByVal ES As EllipsenSektor, ByVal AussenRadiusAbzug As Double, ByVal InnenRadiusAbzug As Double, ByVal SeitenAbzug As Double) As EllipsenSektor
        Dim vStart, vEnd, pStartAussen, pStartInnen, pEndAussen, pEndInnen As Vektor2D
        Dim GStart, GEnd As Gerade2D
        Dim Schnitt As Vektor2D
        ' With nothing to shrink, the sector is returned as it is and its corners are not
        ' recomputed.
        If AussenRadiusAbzug = 0 And InnenRadiusAbzug = 0 And SeitenAbzug = 0 Then
            Return ES
        End If

        ' Both outer radii lose AussenRadiusAbzug and both inner radii gain InnenRadiusAbzug, so
        ' the ring narrows by the sum on each axis. Example: aa = 10 and ai = 4 with deductions of
        ' 1 and 2 give 9 and 6.
        Dim AussenA As Double = ES.aa - AussenRadiusAbzug
        Dim AussenB As Double = ES.ba - AussenRadiusAbzug
        Dim InnenA As Double = ES.ai + InnenRadiusAbzug
        Dim InnenB As Double = ES.bi + InnenRadiusAbzug
        ' If no ring width is left on either axis, the default EllipsenSektor is returned, and its
        ' IsNull is True.
        If AussenA - InnenA <= 0 Or AussenB - InnenB <= 0 Then
            Return Nothing
        End If

        ' Radial directions of the two straight edges, pointing from the inner corner to the outer
        ' corner.
        vStart = ES.StartAussenpunkt - ES.StartInnenpunkt
        vEnd = ES.EndAussenpunkt - ES.EndInnenpunkt
        Dim EllAussen As New Ellipse2D(ES.Mitte, AussenA, AussenB)
        Dim EllInnen As New Ellipse2D(ES.Mitte, InnenA, InnenB)
        ' Each edge moves sideways by SeitenAbzug and stays parallel. The start edge moves toward
        ' the +90 degree side of its radial direction and the end edge toward the -90 degree side.
        ' For a sector that runs counterclockwise from start to end, both edges therefore move
        ' into the sector.
        GStart = GeradeDurchPunkt(ES.StartAussenpunkt + Senkrecht(vStart, SeitenAbzug), New Gerade2D(ES.StartInnenpunkt, ES.StartAussenpunkt))
        GEnd = GeradeDurchPunkt(ES.EndAussenpunkt - Senkrecht(vEnd, SeitenAbzug), New Gerade2D(ES.EndInnenpunkt, ES.EndAussenpunkt))
        ' The new outer corners are where the moved edges meet the shrunk outer ellipse. The
        ' intersection nearer the old outer corner is kept, so each corner stays on the sector's
        ' side of the center.
        pStartAussen = GeradeEllipsenSchnittpunkt(GStart, EllAussen, ES.StartAussenpunkt)
        pEndAussen = GeradeEllipsenSchnittpunkt(GEnd, EllAussen, ES.EndAussenpunkt)

        ' If the moved edges cross outside the enlarged inner ellipse, they meet before reaching
        ' the inner arc. Both inner corners then become that crossing point, which gives a pointed
        ' wedge. Otherwise the inner corners are the intersections with the inner ellipse nearest
        ' the new outer corners.
        If GeradenSchnittpunkt(GStart, GEnd, Schnitt) Then
            If Not InEllipse(Schnitt, EllInnen) Then
                pStartInnen = Schnitt
                pEndInnen = Schnitt
            Else
                pStartInnen = GeradeEllipsenSchnittpunkt(GStart, EllInnen, pStartAussen)
                pEndInnen = GeradeEllipsenSchnittpunkt(GEnd, EllInnen, pEndAussen)
            End If
            Return New EllipsenSektor(ES.Mitte, AussenA, AussenB, InnenA, InnenB, pStartAussen, pStartInnen, pEndAussen, pEndInnen)
        Else
            ' Parallel edges have no crossing, so the inner ellipse is used directly. Where an
            ' edge misses it, the point on that edge nearest the center becomes the inner corner.
            pStartInnen = GeradeEllipsenSchnittpunkt(GStart, EllInnen, pStartAussen)
            If pStartInnen.IsNull Then
                pStartInnen = NaheGeradenPunkt(GStart, ES.Mitte)
            End If
            pEndInnen = GeradeEllipsenSchnittpunkt(GEnd, EllInnen, pEndAussen)
            If pEndInnen.IsNull Then
                pEndInnen = NaheGeradenPunkt(GEnd, ES.Mitte)
            End If
            Return New EllipsenSektor(ES.Mitte, AussenA, AussenB, InnenA, InnenB, pStartAussen, pStartInnen, pEndAussen, pEndInnen)
        End If
    End Function

    '''' Ellipse-Sektor '''
    Public Structure EllipsenSektor
        ''' <summary>Kreismittelpunkt des Kreisausschnittes</summary>
        Private _Mitte As Vektor2D
        ''' <summary>Äußerer Startpunkt</summary>
        Private _StartAussenPunkt As Vektor2D
        ''' <summary>Innerer Startpunkt</summary>
        Private _StartInnenPunkt As Vektor2D
        ''' <summary>Äußerer Endpunkt</summary>
        Private _EndAussenPunkt As Vektor2D
        ''' <summary>Innerer Endpunkt</summary>
        Private _EndInnenPunkt As Vektor2D
        ''' <summary>x Radius des äusseren Bogen</summary>
        Private _aa As Double
        ''' <summary>y Radius des äusseren Bogen</summary>
        Private _ba As Double
        ''' <summary>x Radius des inneren Bogen</summary>
        Private _ai As Double
        ''' <summary>y Radius des inneren Bogen</summary>
        Private _bi As Double

        ''' <summary>
        ''' Builds a sector from its center, a start angle and a sweep in degrees, outer radii a and
        ''' b, and an inner hole given as a percentage of the outer radii. Example: a = 10, b = 6
        ''' and InnenLoch = 50 give inner radii 5 and 3. InnenLoch 0 puts the inner corners at the
        ''' center, which gives a full wedge.
        ''' </summary>
        Public Sub New(ByVal Mitte As Vektor2D, ByVal Startwinkel As Double, ByVal Kreisbogen As Double, ByVal a As Double, ByVal b As Double, Optional ByVal InnenLoch As Double = 0)
            _Mitte = Mitte
            Dim Endwinkel As Double = Kreisbogen / Geometrie2D.Radian
            ' Degrees become radians by dividing by Radian. The end angle is start plus sweep, so
            ' a positive Kreisbogen runs counterclockwise.
            Dim StartWinkel_rad As Double = Startwinkel / Geometrie2D.Radian
            Dim EndWinkel_rad As Double = (Startwinkel + Kreisbogen) / Geometrie2D.Radian

            'bogen-antziger/inner-antziger/inner_loch
            _aa = a : _ba = b
            _ai = InnenLoch / 100 * _aa : _bi = InnenLoch / 100 * _ba

            Dim ellA As New Ellipse2D(_Mitte, _aa, _ba)
            Dim ellI As New Ellipse2D(_Mitte, _ai, _bi)

            Dim bis1, bis2, RP1, RP2 As Vektor2D
            ' aa reads _aa, which must be assigned above. Each ray from the center has length aa
            ' at the given polar angle, and its end serves only as the reference point, so the
            ' corner found is the boundary point on that ray and not the one opposite the center.
            ' These are polar angles, not the ellipse parameter of EllipsenWinkelTransform.
            RP1.BW_to_V(aa, StartWinkel_rad)
            RP2.BW_to_V(aa, EndWinkel_rad)
            bis1 = _Mitte + RP1
            bis2 = _Mitte + RP2

            Dim G1 As New Gerade2D(_Mitte, bis1)
            Dim G2 As New Gerade2D(_Mitte, bis2)
            _StartAussenPunkt = GeradeEllipsenSchnittpunkt(G1, ellA, bis1)
            _EndAussenPunkt = GeradeEllipsenSchnittpunkt(G2, ellA, bis2)

            ' With no hole both inner corners are the center itself. XY_to_V gives a zero vector
            ' the angle Pi/2, so the inner angle properties then read 90 degrees.
            If _ai > 0 Then
                _StartInnenPunkt = GeradeEllipsenSchnittpunkt(G1, ellI, bis1)
                _EndInnenPunkt = GeradeEllipsenSchnittpunkt(G2, ellI, bis2)
            Else
                _StartInnenPunkt = Mitte
                _EndInnenPunkt = Mitte
            End If
        End Sub

        ''' <summary>erzeugt einen EllipsenSektor</summary>
        ''' <param name="Mitte">Kreismittelpunkt</param>
        ''' <param name="StartAussenPunkt">äußerer Startpunkt</param>
        ''' <param name="StartInnenPunkt">innerer Startpunkt</param>
        ''' <param name="EndAussenPunkt">äußerer Endpunkt</param>
        ''' <param name="EndInnenPunkt">innerer Endpunkt</param>
        Public Sub New(ByVal Mitte As Vektor2D, ByVal aa As Double, ByVal ba As Double, ByVal ai As Double, ByVal bi As Double, ByVal StartAussenPunkt As Vektor2D, ByVal StartInnenPunkt As Vektor2D, ByVal EndAussenPunkt As Vektor2D, ByVal EndInnenPunkt As Vektor2D)
            ' Stores every value as given, without recomputing or checking; the caller must put
            ' the corners on the two ellipses, as EllipsenSektorStauchen does.
            _Mitte = Mitte
            _StartAussenPunkt = StartAussenPunkt
            _StartInnenPunkt = StartInnenPunkt
            _EndAussenPunkt = EndAussenPunkt
            _EndInnenPunkt = EndInnenPunkt
            _aa = aa
            _ba = ba
            _ai = ai
            _bi = bi
        End Sub

        Public ReadOnly Property Mitte() As Vektor2D
            Get
                Return _Mitte
            End Get
        End Property

        ''' <summary>äußerer Startpunkt</summary>
        Public ReadOnly Property StartAussenpunkt() As Vektor2D
            Get
                Return _StartAussenPunkt
            End Get
        End Property

        ''' <summary>innerer Startpunkt</summary>
        Public ReadOnly Property StartInnenpunkt() As Vektor2D
            Get
                Return _StartInnenPunkt
            End Get
        End Property

        ''' <summary>äußerer Endpunkt</summary>
        Public ReadOnly Property EndAussenpunkt() As Vektor2D
            Get
                Return _EndAussenPunkt
            End Get
        End Property

        ''' <summary>innerer Endpunkt</summary>
        Public ReadOnly Property EndInnenpunkt() As Vektor2D
            Get
                Return _EndInnenPunkt
            End Get
        End Property

        ''' <summary>Startwinkel zu Startpunkt[Aussen] in Grad</summary>
        Public ReadOnly Property StartAussenWinkel() As Double
            Get
                ' Polar angle of the corner relative to the center, in degrees in [-180, 180),
                ' taken from the angle XY_to_V caches during the subtraction; the three properties
                ' below work the same way.
                Return (_StartAussenPunkt - _Mitte).Winkel * Geometrie2D.Radian
            End Get
        End Property

        ''' <summary>Startwinkel zu Startpunkt[Innen] in Grad</summary>
        Public ReadOnly Property StartInnenWinkel() As Double
            Get
                Return (_StartInnenPunkt - _Mitte).Winkel * Geometrie2D.Radian
            End Get
        End Property

        ''' <summary>Winkel zu EndPunkt[Aussen] in Grad</summary>
        Public ReadOnly Property EndAussenWinkel() As Double
            Get
                Return (_EndAussenPunkt - _Mitte).Winkel * Geometrie2D.Radian
            End Get
        End Property

        ''' <summary>Winkel zu EndPunkt[Innen] in Grad</summary>
        Public ReadOnly Property EndInnenWinkel() As Double
            Get
                Return (_EndInnenPunkt - _Mitte).Winkel * Geometrie2D.Radian
            End Get
        End Property

        ''' <summary>Bogenlänge des äußeren Bogen in Grad</summary>
        Public ReadOnly Property BogenLenAussen() As Double
            Get
                Dim vA, vE As Vektor2D
                vA = _StartAussenPunkt - _Mitte
                vE = _EndAussenPunkt - _Mitte
                ' Sweep from the start corner to the end corner, measured counterclockwise in
                ' degrees. Rounding to three decimals before the test makes a zero difference, or
                ' a negative one, wrap by 360, so the result lies in (0, 360] up to rounding.
                ' Example: start -10 and end 20 give 30; start 90 and end -90 give -180 and then
                ' 180; equal angles give 360, a full ring.
                Dim Result As Double = (vE.Winkel - vA.Winkel) * Geometrie2D.Radian
                If Math.Round(Result, 3) <= 0 Then Result += 360
                Return Result
            End Get
        End Property

        ''' <summary>Bogenlänge des inneren Bogen in Grad</summary>
        Public ReadOnly Property BogenLenInnen() As Double
            Get
                Dim vA, vE As Vektor2D
                vA = _StartInnenPunkt - _Mitte
                vE = _EndInnenPunkt - _Mitte
                Dim Result As Double = (vE.Winkel - vA.Winkel) * Geometrie2D.Radian
                ' Same rule for the inner arc. When both inner corners are the center, both angles
                ' are 90 degrees and the result is 360.
                If Math.Round(Result, 3) <= 0 Then Result += 360
                Return Result
            End Get
        End Property

        Public ReadOnly Property aa() As Double
            Get
                Return _aa
            End Get
        End Property

        Public ReadOnly Property ba() As Double
            Get
                Return _ba
            End Get
        End Property

        Public ReadOnly Property ai() As Double
            Get
                Return _ai
            End Get
        End Property

        Public ReadOnly Property bi() As Double
            Get
                Return _bi
            End Get
        End Property

        Public ReadOnly Property IsNull() As Boolean
            Get
                ' True for the default value that EllipsenSektorStauchen returns on failure, and
                ' for any sector centered at the origin with zero outer radii; inner radii and
                ' corners are not checked.
                Return _Mitte.IsNull And _aa = 0 And _ba = 0
            End Get
        End Property


    End Structure

    '''' STRUCTURES ''''
    Public Structure Vektor2D

        ''' <summary>
        ''' Betrag and Winkel are caches filled only by BW_to_V and XY_to_V. A Vektor2D that is only
        ''' declared has all four fields zero, so its Winkel is 0, while XY_to_V(0, 0) would store
        ''' Pi/2.
        ''' </summary>
        Private _x, _y As Double, _Betrag, _Winkel As Double
        ''' <summary>
        ''' The invariant culture makes ToString and the String conversion use '.' as the decimal
        ''' separator on every locale, so the ', ' between the two components stays unambiguous.
        ''' </summary>
        Private Shared cult As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

        '---------------- Prozedur zur Definition von V aus - Bw
        Public Sub BW_to_V(ByVal Betrag As Double, ByVal Winkel As Double)
            ' A single 2*Pi step folds the angle, so inputs beyond ±3*Pi stay outside (-Pi, Pi].
            If Winkel > Math.PI Then
                _Winkel = Winkel - 2 * Math.PI
            ElseIf Winkel < -Math.PI Then
                _Winkel = Winkel + 2 * Math.PI
            Else
                _Winkel = Winkel
            End If
            ' A negative length means the opposite direction: the angle turns by Pi and the
            ' magnitude is stored positive. x and y below use the signed length and the raw angle,
            ' so both forms describe the same point. Example: Betrag -2 and Winkel 0 give Winkel
            ' Pi, Betrag 2, x = -2 and y = 0.
            If Betrag < 0 Then
                If _Winkel > 0 Then
                    _Winkel -= Math.PI
                Else
                    _Winkel += Math.PI
                End If
            End If
            _Betrag = Math.Abs(Betrag)
            _x = Betrag * Math.Cos(Winkel)
            _y = Betrag * Math.Sin(Winkel)
        End Sub

        '---------------- Prozedur zur Definition von V aus - XY
        Public Sub XY_to_V(ByVal x As Double, ByVal y As Double)
            Dim SP1 As Double

            SP1 = Math.PI / 2

            ' The angle is a quadrant-corrected arctangent: for x > 0 atan is used as it is, and
            ' for x < 0 Pi is added when y > 0 and subtracted otherwise, so the stored angle lies
            ' in [-Pi, Pi). Example: (-1, 1) gives 3*Pi/4, (-1, -1) gives -3*Pi/4, and (-1, 0)
            ' gives -Pi.
            _Betrag = Math.Sqrt(x * x + y * y)

            ' An x within MIN_BETRAG of zero is not divided by. The angle becomes +Pi/2 for y >=
            ' 0, the zero vector included, and -Pi/2 otherwise.
            If Math.Abs(x) < Geometrie2D.MIN_BETRAG Then
                If y >= 0 Then
                    _Winkel = SP1
                Else : _Winkel = -SP1
                End If
            ElseIf Math.Abs(x) < Geometrie2D.MIN_BETRAG Then
                If y > 0 Then
                    _Winkel = SP1
                Else : _Winkel = -SP1
                End If
            ElseIf x > 0 Then
                _Winkel = Math.Atan(y / x)
            Else
                If y > 0 Then
                    _Winkel = Math.Atan(y / x) + Math.PI
                Else
                    _Winkel = Math.Atan(y / x) - Math.PI
                End If
            End If

            _x = x
            _y = y
        End Sub

        'Eigenschaften des Objektes 
        ReadOnly Property x() As Double
            Get
                Return _x
            End Get
        End Property

        ReadOnly Property y() As Double
            Get
                Return _y
            End Get
        End Property

        ReadOnly Property Betrag() As Double
            Get
                Return _Betrag
            End Get
        End Property

        ReadOnly Property Winkel() As Double
            Get
                Return _Winkel
            End Get
        End Property

        ReadOnly Property WinkelDeg() As Double
            Get
                Return Winkel * Geometrie2D.Radian
            End Get
        End Property


        ReadOnly Property IsNull() As Boolean
            Get
                ' Exact comparison with zero, with no tolerance. It is true for the default value
                ' that several functions return on failure, and also for a real result that lies
                ' at the origin.
                Return (Math.Abs(_x) = 0 And Math.Abs(_y) = 0)
            End Get
        End Property


        'Operators

        Public Shared Operator +(ByVal v1 As Vektor2D, ByVal v2 As Vektor2D) As Vektor2D
            Dim result As Vektor2D
            ' Building the result through XY_to_V keeps the cached length and angle in line with
            ' the new components; the operators below do the same.
            result.XY_to_V(v1.x + v2.x, v1.y + v2.y)
            Return result
        End Operator

        Public Shared Operator -(ByVal v1 As Vektor2D, ByVal v2 As Vektor2D) As Vektor2D
            Dim result As Vektor2D
            result.XY_to_V(v1.x - v2.x, v1.y - v2.y)
            Return result
        End Operator

        Public Shared Operator -(ByVal v1 As Vektor2D) As Vektor2D
            ' Negation reuses the scalar product with -1.
            Return v1 * -1
        End Operator

        Public Shared Operator *(ByVal v1 As Vektor2D, ByVal factor As Double) As Vektor2D
            Dim result As Vektor2D
            result.XY_to_V(v1.x * factor, v1.y * factor)
            Return result
        End Operator

        Public Shared Operator *(ByVal factor As Double, ByVal v1 As Vektor2D) As Vektor2D
            Dim result As Vektor2D
            result.XY_to_V(v1.x * factor, v1.y * factor)
            Return result
        End Operator

        Public Shared Operator *(ByVal v1 As Vektor2D, ByVal v2 As Vektor2D) As Double
            ' Vector times vector is the dot product, a Double, not a vector.
            Return v1.x * v2.x + v1.y * v2.y
        End Operator

        Public Shared Operator =(ByVal v1 As Vektor2D, ByVal v2 As Vektor2D) As Boolean
            ' Exact comparison of the components, with no tolerance. The cached Betrag and Winkel
            ' are ignored, so a zero vector from XY_to_V and a default one compare equal.
            Return v1.x = v2.x AndAlso v1.y = v2.y
        End Operator

        Public Shared Operator <>(ByVal v1 As Vektor2D, ByVal v2 As Vektor2D) As Boolean
            Return Not v1 = v2
        End Operator

        Public Overrides Function ToString() As String
            Return "[" & x.ToString(cult) & ", " & y.ToString(cult) & "]"
        End Function

        Public Shared Widening Operator CType(ByVal v As Vektor2D) As String
            Return v.ToString
        End Operator

        Public Shared Narrowing Operator CType(ByVal s As String) As Vektor2D
            ' The greedy first group runs to the last comma inside the brackets, and Regex.Match
            ' searches anywhere in s, so text around the brackets is ignored. Output of ToString
            ' such as "[1.5, -2]" parses back, because Double.Parse accepts the leading space.
            Dim r As New System.Text.RegularExpressions.Regex("\[(?<v1>.+),(?<v2>.+)\]")
            Dim m As System.Text.RegularExpressions.Match = r.Match(s)
            ' A string with no bracketed pair throws ArgumentException; a group that is not a
            ' number makes Double.Parse throw FormatException.
            If Not m.Success Then Throw New ArgumentException
            Dim v1 As Double = Double.Parse(m.Groups.Item("v1").Value, cult)
            Dim v2 As Double = Double.Parse(m.Groups.Item("v2").Value, cult)
            Dim Result As Vektor2D
            Result.XY_to_V(v1, v2)
            Return Result
        End Operator

    End Structure

    ''' <summary>
    ''' Axis-aligned ellipse: a is the semi-axis along x and b the one along y, with no rotation,
    ''' which the intersection code relies on.
    ''' </summary>
    Public Structure Ellipse2D

        ''' <summary>Mittelpunkt der Ellipse</summary>
        Private _Mitte As Vektor2D
        ''' <summary>x Radius</summary>
        Private _a As Double
        ''' <summary>y Radius</summary>
        Private _b As Double

        ''' <summary>Kreis aus Mittepunkt und Radius</summary>
        Public Sub New(ByVal Mitte As Vektor2D, ByVal Radius As Double)
            _Mitte = Mitte
            _a = Radius : _b = Radius
        End Sub

        ''' <summary>Ellipse aus Mittepunkt und Radien</summary>
        Public Sub New(ByVal Mitte As Vektor2D, ByVal a As Double, ByVal b As Double)
            _Mitte = Mitte
            _a = a : _b = b
        End Sub


        ''' <summary>x des Mittelpunktes der Ellipse</summary>
        ReadOnly Property x() As Double
            Get
                Return _Mitte.x
            End Get
        End Property

        ''' <summary>y des Mittelpunktes der Ellipse</summary>
        ReadOnly Property y() As Double
            Get
                Return _Mitte.y
            End Get
        End Property

        ''' <summary>Mittelpunkt der Ellipse als Vektor2D</summary>
        ReadOnly Property Mitte() As Vektor2D
            Get
                Return _Mitte
            End Get
        End Property

        ''' <summary>x Radius</summary>
        ReadOnly Property a() As Double
            Get
                Return _a
            End Get
        End Property

        ''' <summary>y Radius</summary>
        ReadOnly Property b() As Double
            Get
                Return _b
            End Get
        End Property

        ''' <summary>Betrag des Ellipsen-Punktes bei einem gegebenen Winkel (Bogenmaß!)</summary>
        Default ReadOnly Property Entfernung(ByVal WinkelRad As Double) As Double
            Get
                ' Punkt returns an absolute position, so this is the distance from the origin. It
                ' equals the distance from the center only when the center is the origin.
                Return Punkt(WinkelRad).Betrag
            End Get
        End Property

        ''' <summary>Ellipsen-Punkt bei einem gegebenen Winkel (Bogenmaß!)</summary>
        ReadOnly Property Punkt(ByVal WinkelRad As Double) As Vektor2D
            Get
                Dim KritischPunkt, KritischVektor As Vektor2D
                ' A ray of length a from the center at polar angle WinkelRad only supplies the
                ' reference point. The line through the center and that point is intersected with
                ' this ellipse, and the intersection on the ray's side is kept. Example: the unit
                ' circle at (0, 0) and angle 0 give (1, 0). With a = 0 the line degenerates and
                ' the zero vector is returned.
                KritischVektor.BW_to_V(_a, WinkelRad)
                KritischPunkt = _Mitte + KritischVektor
                Return GeradeEllipsenSchnittpunkt(New Gerade2D(_Mitte, KritischPunkt), Me, KritischPunkt)
            End Get
        End Property

        ''' <summary>Gibt an, ob die Ellipse definiert ist</summary>
        ReadOnly Property IsNull() As Boolean
            Get
                Return _Mitte.IsNull And _a = 0 And _b = 0
            End Get
        End Property

        Public Shared Operator *(ByVal Ellipse As Ellipse2D, ByVal Faktor As Double) As Ellipse2D
            ' Scales both radii about the unchanged center. A negative factor gives negative
            ' radii, which act like positive ones in the intersection code because it only uses
            ' their squares.
            Return New Ellipse2D(Ellipse.Mitte, Ellipse.a * Faktor, Ellipse.b * Faktor)
        End Operator

        Public Shared Operator *(ByVal Faktor As Double, ByVal Ellipse As Ellipse2D) As Ellipse2D
            Return New Ellipse2D(Ellipse.Mitte, Ellipse.a * Faktor, Ellipse.b * Faktor)
        End Operator

    End Structure

    Public Structure Gerade2D

        ''' <summary>a*x + b*y + c = 0</summary>
        Private _a, _b, _c As Double

        Public Sub New(ByVal a As Double, ByVal b As Double, ByVal c As Double)
            _a = a
            _b = b
            _c = c
        End Sub

        ''' <summary>Gerade aus Steigung und Y0</summary>
        Public Sub New(ByVal m As Double, ByVal y0 As Double)
            ' m*x - y + y0 = 0, which is y = m*x + y0.
            _a = m
            _b = -1
            _c = y0
        End Sub

        ''' <summary>eine Gerade durch 2 Punkte</summary>
        Public Sub New(ByVal v1 As Vektor2D, ByVal v2 As Vektor2D)
            ' Cross-product form: both points satisfy a*x + b*y + c = 0, and (-b, a) equals v1 -
            ' v2, so Richtungvektor points from v2 toward v1. Equal points give all coefficients
            ' zero. Example: (0, 0) and (2, 0) give a = 0, b = 2 and c = 0.
            _a = v1.y - v2.y
            _b = v2.x - v1.x
            _c = v1.x * v2.y - v1.y * v2.x
        End Sub

        ''' <summary>eine Gerade durch 2 Punkte</summary>
        Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
            _a = y1 - y2
            _b = x2 - x1
            _c = x1 * y2 - y1 * x2
        End Sub

        ReadOnly Property a() As Double
            Get
                Return _a
            End Get
        End Property

        ReadOnly Property b() As Double
            Get
                Return _b
            End Get
        End Property

        ReadOnly Property c() As Double
            Get
                Return _c
            End Get
        End Property

        ''' <summary>liefert die Steigung der Geraden</summary>
        ReadOnly Property m() As Double
            Get
                ' Vertical lines (b = 0) report +Infinity whatever their direction.
                If _b = 0 Then
                    Return Double.PositiveInfinity
                Else
                    Return -_a / _b
                End If
            End Get
        End Property

        ''' <summary>liefert den Y-Abschnitt der Geraden</summary>
        ReadOnly Property y0() As Double
            Get
                ' -c/b is the y value at x = 0; vertical lines have none and report +Infinity.
                If _b = 0 Then
                    Return Double.PositiveInfinity
                Else
                    Return -_c / _b
                End If
            End Get
        End Property

        ReadOnly Property Winkel() As Double
            Get
                ' Angle of the line modulo Pi, in (-Pi/2, Pi/2], with vertical lines at Pi/2.
                ' Unlike Richtungvektor, it does not tell the two directions apart.
                If _b = 0 Then
                    Return Math.PI / 2
                Else
                    Return Math.Atan(m)
                End If
            End Get
        End Property

        ''' <summary>gibt an ob die Gerade definiert ist</summary>
        ReadOnly Property IsNull() As Boolean
            Get
                Return (_a = 0 And _b = 0 And _c = 0)
            End Get
        End Property

        ''' <summary>gibt den Punkt der Geraden mit dem angegebenen X-Wert zurück</summary>
        Default ReadOnly Property Punkt_zu_x(ByVal x As Double) As Vektor2D
            Get
                Dim Result As Vektor2D
                ' Solves for y. A vertical line has no single y and returns the default zero
                ' vector; as the default property, Gerade(x) gives the same result.
                If _b <> 0 Then
                    Result.XY_to_V(x, -(_c + _a * x) / _b)
                End If
                Return Result
            End Get
        End Property

        ''' <summary>gibt den Punkt der Geraden mit dem angegebenen Y-Wert zurück</summary>
        ReadOnly Property Punkt_zu_y(ByVal y As Double) As Vektor2D
            Get
                Dim Result As Vektor2D
                ' Solves for x; a horizontal line returns the zero vector.
                If _a <> 0 Then
                    Result.XY_to_V(-(_c + _b * y) / _a, y)
                End If
                Return Result
            End Get
        End Property

        'hilfsweise unit Vektor mit gleicher Ausrichtung wie Geraden
        ReadOnly Property Richtungvektor() As Vektor2D
            Get
                Dim result As Vektor2D
                ' The normal (a, b) turned a quarter turn counterclockwise and scaled to length 1.
                ' A line with a = b = 0 gives the zero vector. Example: a = 0 and b = 2 give (-1,
                ' 0).
                Dim laenge As Double = Math.Sqrt(_a * _a + _b * _b)
                If laenge > 0 Then
                    result.XY_to_V(-_b / laenge, _a / laenge)
                End If
                Return result
            End Get
        End Property

        Public Shared Function Geradenrichtungsvektor(ByVal Gerade As Gerade2D) As Vektor2D
            Dim result As Vektor2D
            ' Same direction as Richtungvektor, but the length follows the coefficients instead of
            ' being 1.
            result.XY_to_V(-Gerade.b, Gerade.a)
            Return result
        End Function

        Public Shared Function ParameterForm(ByVal Gerade As Gerade2D, ByRef p As Vektor2D, ByRef q As Vektor2D) As Boolean
            ' Splits the line into a direction p and a point q for the form q + t*p. q is the
            ' x-axis crossing for vertical lines and the y-axis crossing otherwise. Only a = b = 0
            ' returns False, with q set to zero and p to the zero vector. Example: y = 2x + 1, as
            ' (2, -1, 1), gives p = (1, 2) and q = (0, 1).
            p.XY_to_V(-Gerade.b, Gerade.a)
            If Gerade.b = 0 Then
                If Gerade.a = 0 Then
                    q.XY_to_V(0, 0)
                    Return False
                End If
                q.XY_to_V(-Gerade.c / Gerade.a, 0)
            Else
                q.XY_to_V(0, -Gerade.c / Gerade.b)
            End If
            Return True
        End Function

    End Structure

End Class
