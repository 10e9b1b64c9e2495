''' <summary>
''' Models a protective device's time-current characteristic as two bands of support points, a
''' minimum and a maximum curve, each turned into a parametric natural cubic spline in
''' log10(current)/log10(time) space. The constructor loads both lists, keeping raw values for range
''' queries and log values plus a cumulative chord-length parameter for the splines; Interpolation
''' then fills the coefficients through SplineInterpolation and TridiagonalMatrix. Lookups
''' (t_min/t_max, Ip_min/Ip_max) locate a segment, solve one cubic coordinate for the local
''' parameter with PegasusMethode and evaluate the other coordinate there. Kurve_min/Kurve_max
''' sample a curve into plot arrays. Most methods catch failures, store them in LastException and
''' report False, -1 or NaN; the range properties throw instead.
''' </summary>
Public Class clsSchutzkennlinie

    ''' <summary>
    ''' Get_t sets only Kennlinie (value on the curve), unendlich (outside the range on the first
    ''' support point's side, first support time returned) and sofort (beyond the last point's side,
    ''' last support time returned). Alias members share the numeric value of their base member, so
    ''' a Select Case on Keine_Ausloesung matches unendlich; Init and KeinBerechenbarerStrom
    ''' continue the automatic numbering as 4 and 5.
    ''' </summary>
    Public Enum enmAbschaltzeit
        unbekannt
        Kennlinie
        unendlich
        sofort
        ' Zustände der Auswertung im Wirkungsbereich: kein Fehlerstrom / noch keine berechenbare Zeit
        Init
        KeinBerechenbarerStrom
        ' Weitere Namen der Aufrufer
        Undefiniert = unbekannt
        Normal = Kennlinie
        Unterhalb = unendlich
        Keine = unendlich
        Keine_Ausloesung = unendlich
        unendliche_Zeit = unendlich
        Oberhalb = sofort
        Sofortausloesung = sofort
        Direkt = sofort
    End Enum
    ''' <summary>
    ''' Get_Ip sets Kennlinie for a time inside the curve, Minimal beyond the first support point's
    ''' side and Maximal beyond the last point's side.
    ''' </summary>
    Public Enum enmAusloesestrom
        unbekannt
        Kennlinie
        Minimal
        Maximal
    End Enum

    ''' <summary>
    ''' Index i of p_min and of the S_min arrays refers to the same support point, likewise for the
    ''' max curve, so both must be filled together as PunkteLaden does.
    ''' </summary>
    Private Structure Kennlinie_Type
        Public Strom_In As Double     'Bemessungsstrom
        Public Row_min As Integer     'Position in Datenbank
        Public Row_max As Integer     'Position in Datenbank
        Public p_min() As Pkt_Type    'Stützstellen
        Public p_max() As Pkt_Type    'Stützstellen
        Public S_min As Spline_Type  'Splineinterpolation
        Public S_max As Spline_Type  'Splineinterpolation
    End Structure
    Private Structure Pkt_Type
        Public dblRow As Integer     'Row in Datenbank
        Public dblIp As Double     'Kurzschlusstrom
        Public dblT As Double     'Abschaltzeit
        Public blnX As Boolean
        Public blnY As Boolean
    End Structure
    ''' <summary>
    ''' Parametric spline: dblX and dblY are log10 of current and time at each knot, dblQ the
    ''' cumulative chord length used as the shared parameter. For segment i and local parameter u =
    ''' q - dblQ(i), X = dblX(i) + u*(dblBX(i) + u*(dblCX(i) + u*dblDX(i))), and Y uses the matching
    ''' *Y coefficients.
    ''' </summary>
    Private Structure Spline_Type
        Public dblQ() As Double
        Public dblX() As Double
        Public dblY() As Double
        Public dblBX() As Double
        Public dblCX() As Double
        Public dblDX() As Double
        Public dblBY() As Double
        Public dblCY() As Double
        Public dblDY() As Double
    End Structure

#Region "Daten"
    ''' <summary>
    ''' Holds both curves; every query reads from it and only the constructor writes it.
    ''' </summary>
    Private udtKennlinie As Kennlinie_Type

    ''' <summary>
    ''' PunkteLaden's result is discarded, so a load failure shows only through LastException.
    ''' </summary>
    Public Sub New(ByVal Stuezpunkte_min As List(Of stcStuetzpunkt),
                   ByVal Stuezpunkte_max As List(Of stcStuetzpunkt))
        PunkteLaden(Stuezpunkte_min, Stuezpunkte_max)
    End Sub

    ''' <summary>
    ''' Most recent exception caught by any method; nothing resets it, so it can outlive later
    ''' successful calls.
    ''' </summary>
    Private _LastException As Exception
    Public ReadOnly Property LastException() As Exception
        Get
            Return _LastException
        End Get
    End Property

#End Region

#Region "Modul Kennlinie"
    ''' <summary>
    ''' Samples the minimum curve for plotting and returns the upper bound of x and y, or -1.
    ''' GetZeitBereich acts as a guard: it fails, and -1 results, unless both curves have at least
    ''' two support points.
    ''' </summary>
    Public Function Kurve_min(ByRef x() As Double,
                            ByRef y() As Double,
                            Optional ByVal AnzahlSegmentpunkte As Integer = 20) As Integer
        Dim ymin As Double
        Dim ymax As Double
        If GetZeitBereich(ymin, ymax) = True Then
            Return CreatePktArray(x, y, udtKennlinie.S_min, udtKennlinie.p_min, ymin, ymax, AnzahlSegmentpunkte)
        Else
            Return -1
        End If

    End Function
    ''' <summary>
    ''' Same as Kurve_min, sampling the maximum curve.
    ''' </summary>
    Public Function Kurve_max(ByRef x() As Double,
                            ByRef y() As Double,
                            Optional ByVal AnzahlSegmentpunkte As Integer = 20) As Integer
        Dim ymin As Double
        Dim ymax As Double
        If GetZeitBereich(ymin, ymax) = True Then
            Return CreatePktArray(x, y, udtKennlinie.S_max, udtKennlinie.p_max, ymin, ymax, AnzahlSegmentpunkte)
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Scans every p_min point for the smallest and largest current instead of using the first and
    ''' last, so unsorted input is handled. Without loaded points the access to index 0 throws and
    ''' False is returned.
    ''' </summary>
    Public Function GetStromBereichTmin(ByRef Ipmin As Double, ByRef Ipmax As Double) As Boolean
        Try
            Ipmin = udtKennlinie.p_min(0).dblIp
            Ipmax = udtKennlinie.p_min(0).dblIp
            Dim intCnt As Integer
            For intCnt = 1 To UBound(udtKennlinie.p_min)
                If Ipmax < udtKennlinie.p_min(intCnt).dblIp Then
                    Ipmax = udtKennlinie.p_min(intCnt).dblIp
                End If
                If Ipmin > udtKennlinie.p_min(intCnt).dblIp Then
                    Ipmin = udtKennlinie.p_min(intCnt).dblIp
                End If
            Next
            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same scan as GetStromBereichTmin over the maximum curve's points.
    ''' </summary>
    Public Function GetStromBereichTmax(ByRef Ipmin As Double, ByRef Ipmax As Double) As Boolean
        Try
            Ipmin = udtKennlinie.p_max(0).dblIp
            Ipmax = udtKennlinie.p_max(0).dblIp
            Dim intCnt As Integer
            For intCnt = 1 To UBound(udtKennlinie.p_max)
                If Ipmax < udtKennlinie.p_max(intCnt).dblIp Then
                    Ipmax = udtKennlinie.p_max(intCnt).dblIp
                End If
                If Ipmin > udtKennlinie.p_max(intCnt).dblIp Then
                    Ipmin = udtKennlinie.p_max(intCnt).dblIp
                End If
            Next
            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' yMax is the larger of the two curves' first times. For yMin the second-to-last times are
    ''' compared and the last time of the curve with the smaller second-to-last time is taken, the
    ''' maximum curve on a tie. Example: second-to-last times 0.1 (max) and 0.05 (min) give yMin =
    ''' last time of p_min. Fewer than two points in either curve makes UBound - 1 index -1, which
    ''' throws and gives False.
    ''' </summary>
    Public Function GetZeitBereich(ByRef yMin As Double, ByRef yMax As Double) As Boolean
        Try
            If udtKennlinie.p_max(0).dblT < udtKennlinie.p_min(0).dblT Then
                yMax = udtKennlinie.p_min(0).dblT
            Else
                yMax = udtKennlinie.p_max(0).dblT
            End If
            If udtKennlinie.p_max(UBound(udtKennlinie.p_max) - 1).dblT > udtKennlinie.p_min(UBound(udtKennlinie.p_min) - 1).dblT Then
                yMin = udtKennlinie.p_min(UBound(udtKennlinie.p_min)).dblT
            Else
                yMin = udtKennlinie.p_max(UBound(udtKennlinie.p_max)).dblT
            End If
            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Trip time for a current on the respective curve; Abschaltzeit tells whether the value lies
    ''' on the curve or was clamped, and NaN marks a failure.
    ''' </summary>
    Public Function t_min(ByVal Ip As Double,
                      ByRef Abschaltzeit As enmAbschaltzeit) As Double
        Return Get_t(udtKennlinie.S_min, Ip, Abschaltzeit)
    End Function
    Public Function t_max(ByVal Ip As Double,
                      ByRef Abschaltzeit As enmAbschaltzeit) As Double
        Return Get_t(udtKennlinie.S_max, Ip, Abschaltzeit)
    End Function

    ''' <summary>
    ''' Inverse lookup, trip current for a time; Ausloesestrom tells whether the value was clamped.
    ''' </summary>
    Public Function Ip_min(ByVal t As Double,
                       ByRef Ausloesestrom As enmAusloesestrom) As Double
        Return Get_Ip(udtKennlinie.S_min, t, Ausloesestrom)
    End Function
    Public Function Ip_max(ByVal t As Double,
                       ByRef Ausloesestrom As enmAusloesestrom) As Double
        Return Get_Ip(udtKennlinie.S_max, t, Ausloesestrom)
    End Function

    Public ReadOnly Property Ipmin_von As Double
        Get
            Return udtKennlinie.p_min(0).dblIp
        End Get
    End Property
    Public ReadOnly Property Ipmin_bis As Double
        Get
            Return udtKennlinie.p_min(UBound(udtKennlinie.p_min)).dblIp
        End Get
    End Property
    Public ReadOnly Property Ipmax_von As Double
        Get
            Return udtKennlinie.p_max(0).dblIp
        End Get
    End Property
    Public ReadOnly Property Ipmax_bis As Double
        Get
            Return udtKennlinie.p_max(UBound(udtKennlinie.p_max)).dblIp
        End Get
    End Property
    Public ReadOnly Property tmin_von As Double
        Get
            Return udtKennlinie.p_min(0).dblT
        End Get
    End Property
    Public ReadOnly Property tmin_bis As Double
        Get
            Return udtKennlinie.p_min(UBound(udtKennlinie.p_min)).dblT
        End Get
    End Property
    Public ReadOnly Property tmax_von As Double
        Get
            Return udtKennlinie.p_max(0).dblT
        End Get
    End Property
    Public ReadOnly Property tmax_bis As Double
        Get
            Return udtKennlinie.p_max(UBound(udtKennlinie.p_max)).dblT
        End Get
    End Property
#End Region

#Region "Hilfsfunktionen"

    ''' <summary>
    ''' Grows p_* and S_* by one element per point with ReDim Preserve so indices stay aligned. dblQ
    ''' accumulates the straight distance between consecutive points in log-log space. Example: (10
    ''' A, 100 s) then (100 A, 1 s) become (1, 2) and (2, 0), so dblQ = 0 and √5 ≈ 2.236. Only the
    ''' maximum curve's Interpolation result becomes the return value.
    ''' </summary>
    Private Function PunkteLaden(ByVal Stuezpunkte_min As List(Of stcStuetzpunkt),
                            ByVal Stuezpunkte_max As List(Of stcStuetzpunkt)) As Boolean
        Dim intRow As Integer

        Try
            intRow = 0
            For Each Strom_struc_min As stcStuetzpunkt In Stuezpunkte_min
                ReDim Preserve udtKennlinie.S_min.dblX(intRow)
                ReDim Preserve udtKennlinie.S_min.dblY(intRow)
                ReDim Preserve udtKennlinie.S_min.dblQ(intRow)
                ReDim Preserve udtKennlinie.p_min(intRow)
                udtKennlinie.p_min(intRow).blnX = True
                udtKennlinie.p_min(intRow).blnY = True
                udtKennlinie.p_min(intRow).dblIp = Strom_struc_min.I
                udtKennlinie.p_min(intRow).dblT = Strom_struc_min.t
                udtKennlinie.S_min.dblY(intRow) = Math.Log10(Strom_struc_min.t)
                udtKennlinie.S_min.dblX(intRow) = Math.Log10(Strom_struc_min.I)

                If intRow = 0 Then
                    udtKennlinie.S_min.dblQ(0) = 0
                Else
                    ' Consecutive points must differ, since a zero step here becomes a zero
                    ' interval length that SplineInterpolation divides by.
                    udtKennlinie.S_min.dblQ(intRow) = udtKennlinie.S_min.dblQ(intRow - 1) +
                                              Math.Sqrt((udtKennlinie.S_min.dblX(intRow) - udtKennlinie.S_min.dblX(intRow - 1)) ^ 2 +
                                                        (udtKennlinie.S_min.dblY(intRow) - udtKennlinie.S_min.dblY(intRow - 1)) ^ 2)
                End If
                intRow += 1
            Next

            ' Fitted before the maximum curve is read, using only S_min.
            Interpolation(udtKennlinie.S_min)

            intRow = 0
            For Each Strom_struc_max As stcStuetzpunkt In Stuezpunkte_max
                ReDim Preserve udtKennlinie.S_max.dblX(intRow)
                ReDim Preserve udtKennlinie.S_max.dblY(intRow)
                ReDim Preserve udtKennlinie.S_max.dblQ(intRow)
                ReDim Preserve udtKennlinie.p_max(intRow)
                udtKennlinie.p_max(intRow).blnX = True
                udtKennlinie.p_max(intRow).blnY = True
                udtKennlinie.p_max(intRow).dblIp = Strom_struc_max.I
                udtKennlinie.p_max(intRow).dblT = Strom_struc_max.t
                udtKennlinie.S_max.dblY(intRow) = Math.Log10(Strom_struc_max.t)
                udtKennlinie.S_max.dblX(intRow) = Math.Log10(Strom_struc_max.I)

                If intRow = 0 Then
                    udtKennlinie.S_max.dblQ(0) = 0
                Else
                    udtKennlinie.S_max.dblQ(intRow) = udtKennlinie.S_max.dblQ(intRow - 1) +
                                              Math.Sqrt((udtKennlinie.S_max.dblX(intRow) - udtKennlinie.S_max.dblX(intRow - 1)) ^ 2 +
                                                        (udtKennlinie.S_max.dblY(intRow) - udtKennlinie.S_max.dblY(intRow - 1)) ^ 2)
                End If
                intRow += 1
            Next

            Return Interpolation(udtKennlinie.S_max)
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Takes AnzahlSegmentpunkte samples per support-point interval, spaced linearly in amperes
    ''' rather than logarithmically, evaluates Get_t at each, then appends the final support point.
    ''' Example: 3 points and 20 per segment give indices 0 to 39 from the loops plus index 40, and
    ''' 40 is returned.
    ''' </summary>
    Private Function CreatePktArray(ByRef x() As Double,
                                    ByRef y() As Double,
                                    ByRef Spline As Spline_Type,
                                    ByRef Punkte() As Pkt_Type,
                                    ByRef yMin As Double,
                                    ByRef yMax As Double,
                                    ByVal AnzahlSegmentpunkte As Integer
                                    ) As Integer

        Dim Bereich As Integer
        Dim dblP As Double
        Dim Cnt2 As Integer
        Dim Abschaltzeit As enmAbschaltzeit

        Try


            ReDim Preserve x(1)
            ReDim Preserve y(1)
            Bereich = 0
            ' After the loop completes Bereich equals UBound(Punkte), because the For counter ends
            ' one past its limit; the lines after the loop rely on this to address the last point.
            ' With a single point the loop never runs and Bereich stays 0.
            For Bereich = 0 To UBound(Punkte) - 1
                ' Folgender Punkt - aktueller Punkt = Delta Punkt
                dblP = (Punkte(Bereich + 1).dblIp - Punkte(Bereich).dblIp) / AnzahlSegmentpunkte
                ' Sample Cnt2 of segment Bereich lands at index AnzahlSegmentpunkte*Bereich +
                ' Cnt2; from 10 A to 100 A with 20 samples the step dblP is 4.5 A, giving 10,
                ' 14.5, … 95.5.
                For Cnt2 = 0 To AnzahlSegmentpunkte - 1
                    ReDim Preserve x(AnzahlSegmentpunkte * Bereich + Cnt2)
                    ReDim Preserve y(AnzahlSegmentpunkte * Bereich + Cnt2)
                    x(AnzahlSegmentpunkte * Bereich + Cnt2) = (Punkte(Bereich).dblIp + dblP * Cnt2)
                    y(AnzahlSegmentpunkte * Bereich + Cnt2) = Get_t(Spline, x(AnzahlSegmentpunkte * Bereich + Cnt2), Abschaltzeit)
                Next
            Next
            ' Appends the last support point itself so the sampled curve ends exactly there.
            ReDim Preserve x(AnzahlSegmentpunkte * Bereich)
            ReDim Preserve y(AnzahlSegmentpunkte * Bereich)
            x(AnzahlSegmentpunkte * Bereich) = Punkte(Bereich).dblIp
            y(AnzahlSegmentpunkte * Bereich) = Get_t(Spline, x(AnzahlSegmentpunkte * Bereich), Abschaltzeit)

            ' Upper bound, one less than the sample count.
            Return UBound(x)
        Catch ex As Exception
            _LastException = ex
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Converts the current to log10, picks the segment whose X range holds it, solves X(u) =
    ''' log10(Ip) for the local parameter di with PegasusMethode and evaluates Y(di). X may rise or
    ''' fall along the parameter, so the segment search differs per direction. Example with the two
    ''' points (1, 2) and (2, 0): Ip = 31.6 A gives log 1.5, di = 1.118 and Y = 2 - 1.118*0.894 = 1,
    ''' so 10 s is returned.
    ''' </summary>
    Private Function Get_t(ByRef s As Spline_Type,
                           ByRef dIp As Double,
                           ByRef Abschaltzeit As enmAbschaltzeit
                          ) As Double
        Dim Bereich As Integer
        Dim Cnt As Integer
        Dim intLast As Integer

        'x ... LogIp
        'y ... log Abschaltzeit

        Dim dlx As Double
        Dim dly As Double
        Dim di As Double

        Try

            ' Ip must be positive for a finite logarithm.
            dlx = Math.Log10(dIp)
            intLast = UBound(s.dblQ)

            ' Rising: the first segment whose right knot exceeds dlx is taken; if none does, the
            ' preset last segment remains.
            If s.dblX(intLast) >= s.dblX(0) Then
                'Verlauf steigend
                Bereich = intLast - 1
                For Cnt = 0 To UBound(s.dblQ) - 2
                    If dlx < s.dblX(Cnt + 1) Then
                        Bereich = Cnt                 'Zwischen Cnt und Cnt+1 ist der Punkt
                        Exit For
                    End If
                Next
                If Bereich = 0 Then
                    'kleiner als erster Wert - oder alles von oo nach t kann keine Aussage treffen
                    If dlx >= s.dblX(0) Then
                        ' Segment 0 starts at parameter 0, so dblQ(1) is its length directly.
                        PegasusMethode(s.dblX(Bereich), s.dblBX(Bereich), s.dblCX(Bereich), s.dblDX(Bereich),
                                dlx, s.dblQ(1), di)
                        Abschaltzeit = enmAbschaltzeit.Kennlinie
                    Else
                        Abschaltzeit = enmAbschaltzeit.unendlich
                    End If
                ElseIf Bereich = UBound(s.dblQ) - 1 Then
                    'grösser als letzter Wert oder alles von t nach 0
                    If dlx <= s.dblX(intLast) Then
                        ' Last segment; past X(intLast) the last support time is returned with
                        ' sofort.
                        Me.PegasusMethode(s.dblX(Bereich), s.dblBX(Bereich), s.dblCX(Bereich), s.dblDX(Bereich),
                                dlx, s.dblQ(Bereich + 1) - s.dblQ(Bereich), di)
                        Abschaltzeit = enmAbschaltzeit.Kennlinie
                    Else
                        Abschaltzeit = enmAbschaltzeit.sofort
                    End If
                Else
                    'Befindet sich zwischen Bereich und Bereich+1
                    Me.PegasusMethode(s.dblX(Bereich), s.dblBX(Bereich), s.dblCX(Bereich), s.dblDX(Bereich),
                            dlx, s.dblQ(Bereich + 1) - s.dblQ(Bereich), di)
                    Abschaltzeit = enmAbschaltzeit.Kennlinie
                End If
            Else
                'Verlauf fallend
                Bereich = 0
                ' Falling: scanning down from the last interior knot, the highest index whose X
                ' still exceeds dlx is taken, so dlx lies between X(Bereich+1) and X(Bereich).
                For Cnt = UBound(s.dblQ) - 1 To 1 Step -1
                    If dlx < s.dblX(Cnt) Then
                        Bereich = Cnt
                        Exit For
                    End If
                Next
                If Bereich = 0 Then
                    'grösser als letzter Wert
                    If dlx <= s.dblX(0) Then
                        PegasusMethode(s.dblX(Bereich), s.dblBX(Bereich), s.dblCX(Bereich), s.dblDX(Bereich),
                                        dlx, s.dblQ(1), di)
                        Abschaltzeit = enmAbschaltzeit.Kennlinie
                    Else
                        Abschaltzeit = enmAbschaltzeit.unendlich
                    End If
                ElseIf Bereich = UBound(s.dblQ) - 1 Then
                    'kleiner als erster Wert
                    If dlx >= s.dblX(intLast) Then
                        PegasusMethode(s.dblX(Bereich), s.dblBX(Bereich), s.dblCX(Bereich), s.dblDX(Bereich),
                                        dlx, s.dblQ(Bereich + 1) - s.dblQ(Bereich), di)
                        Abschaltzeit = enmAbschaltzeit.Kennlinie
                    Else
                        Abschaltzeit = enmAbschaltzeit.sofort
                    End If
                Else
                    'Befindet sich zwischen Bereich und Bereich-1
                    PegasusMethode(s.dblX(Bereich), s.dblBX(Bereich), s.dblCX(Bereich), s.dblDX(Bereich),
                                        dlx, s.dblQ(Bereich + 1) - s.dblQ(Bereich), di)
                    Abschaltzeit = enmAbschaltzeit.Kennlinie
                End If
            End If
            ' PegasusMethode sets di to 0 when it finds no root, so the knot value dblY(Bereich)
            ' results then. The clamped cases return the first or last support time.
            Select Case Abschaltzeit
                Case enmAbschaltzeit.unendlich
                    dly = s.dblY(0)
                Case enmAbschaltzeit.sofort
                    dly = s.dblY(UBound(s.dblQ))
                Case Else
                    dly = (s.dblY(Bereich) + (di * (s.dblBY(Bereich) + (di * (s.dblCY(Bereich) + (di * (s.dblDY(Bereich))))))))
            End Select
            ' Back from log10 to seconds.
            Return 10 ^ (dly)
        Catch ex As Exception
            _LastException = ex
            Return Double.NaN
        End Try
    End Function
    ''' <summary>
    ''' Mirror of Get_t with the coordinates swapped: log10 of the time selects a segment by dblY,
    ''' PegasusMethode solves Y(u) = log10(t), and X at that parameter gives the current. Example
    ''' with the points (1, 2) and (2, 0): Y falls, so the falling branch applies; t = 10 s gives
    ''' log 1, di = 1.118 and X = 1 + 1.118*0.447 = 1.5, i.e. 31.6 A.
    ''' </summary>
    Private Function Get_Ip(ByRef s As Spline_Type,
                            ByRef dT As Double,
                            ByRef Ausloesestrom As enmAusloesestrom
                           ) As Double
        Dim Bereich As Integer
        Dim Cnt As Integer
        Dim intLast As Integer

        'x ... Log Ip
        'y ... log t

        Dim dlx As Double
        Dim dly As Double
        Dim di As Double

        Try
            dly = Math.Log10(dT)
            intLast = UBound(s.dblQ)

            If s.dblY(intLast) >= s.dblY(0) Then
                'Verlauf steigend
                Bereich = intLast - 1
                For Cnt = 0 To UBound(s.dblQ) - 2
                    If dly < s.dblY(Cnt + 1) Then
                        Bereich = Cnt                 'Zwischen Cnt und Cnt+1 ist der Punkt
                        Exit For
                    End If
                Next
                If Bereich = 0 Then
                    'kleiner als erster Wert
                    If dly >= s.dblY(0) Then
                        PegasusMethode(s.dblY(Bereich), s.dblBY(Bereich), s.dblCY(Bereich), s.dblDY(Bereich),
                                        dly, s.dblQ(1), di)
                        Ausloesestrom = enmAusloesestrom.Kennlinie
                    Else
                        Ausloesestrom = enmAusloesestrom.Minimal
                    End If
                ElseIf Bereich = UBound(s.dblQ) - 1 Then
                    'grösser als letzter Wert oder alles von t nach 0
                    If dly <= s.dblY(intLast) Then
                        PegasusMethode(s.dblY(Bereich), s.dblBY(Bereich), s.dblCY(Bereich), s.dblDY(Bereich),
                                        dly, s.dblQ(Bereich + 1) - s.dblQ(Bereich), di)
                        Ausloesestrom = enmAusloesestrom.Kennlinie
                    Else
                        Ausloesestrom = enmAusloesestrom.Maximal
                    End If
                Else
                    'Befindet sich zwischen Bereich und Bereich+1
                    PegasusMethode(s.dblY(Bereich), s.dblBY(Bereich), s.dblCY(Bereich), s.dblDY(Bereich),
                                dly, s.dblQ(Bereich + 1) - s.dblQ(Bereich), di)
                    Ausloesestrom = enmAusloesestrom.Kennlinie
                End If
            Else
                'Verlauf fallend
                Bereich = 0
                For Cnt = UBound(s.dblQ) - 1 To 1 Step -1
                    If dly < s.dblY(Cnt) Then
                        Bereich = Cnt
                        Exit For
                    End If
                Next
                If Bereich = 0 Then
                    'grösser als letzter Wert
                    If dly <= s.dblY(0) Then
                        PegasusMethode(s.dblY(Bereich), s.dblBY(Bereich), s.dblCY(Bereich), s.dblDY(Bereich),
                                dly, s.dblQ(1), di)
                        Ausloesestrom = enmAusloesestrom.Kennlinie
                    Else
                        Ausloesestrom = enmAusloesestrom.Minimal
                        ' In this branch Minimal returns 0 at once instead of reaching the Select
                        ' Case below, where Minimal gives 10^dblX(0).
                        Return 0
                    End If
                ElseIf Bereich = UBound(s.dblQ) - 1 Then
                    'kleiner als erster Wert
                    If dly >= s.dblY(intLast) Then
                        PegasusMethode(s.dblY(Bereich), s.dblBY(Bereich), s.dblCY(Bereich), s.dblDY(Bereich),
                                        dly, s.dblQ(Bereich + 1) - s.dblQ(Bereich), di)
                        Ausloesestrom = enmAusloesestrom.Kennlinie
                    Else
                        Ausloesestrom = enmAusloesestrom.Maximal
                    End If
                Else
                    'Befindet sich zwischen Bereich und Bereich-1
                    PegasusMethode(s.dblY(Bereich), s.dblBY(Bereich), s.dblCY(Bereich), s.dblDY(Bereich),
                            dly, s.dblQ(Bereich + 1) - s.dblQ(Bereich), di)
                    Ausloesestrom = enmAusloesestrom.Kennlinie
                End If
            End If
            ' Minimal and Maximal clamp to the first and last support current.
            Select Case Ausloesestrom
                Case enmAusloesestrom.Minimal
                    dlx = s.dblX(0)
                Case enmAusloesestrom.Maximal
                    dlx = s.dblX(UBound(s.dblQ))
                Case Else
                    dlx = (s.dblX(Bereich) + (di * (s.dblBX(Bereich) + (di * (s.dblCX(Bereich) + (di * (s.dblDX(Bereich))))))))
            End Select
            Return 10 ^ dlx

        Catch ex As Exception
            _LastException = ex
            Return Double.NaN
        End Try
    End Function
    ''' <summary>
    ''' Finds u in [0, x_max] with a + b*u + c*u² + d*u³ = y, i.e. where one spline coordinate of a
    ''' segment reaches the target. The root stays bracketed between Eingrenzung and alpha with
    ''' residuals beta and gamma and is refined by secant steps; when the new point has the same
    ''' sign as gamma, beta is scaled by gamma/(gamma + y_neu), the Pegasus variant of regula falsi,
    ''' so the stale end also moves. Returns False with x = 0 for a zero-length interval or when
    ''' f(0) and f(x_max) share a sign.
    ''' </summary>
    Private Function PegasusMethode(ByRef a As Double,
                             ByRef b As Double,
                             ByRef c As Double,
                             ByRef d As Double,
                             ByRef y As Double,           'gesuchter y-Wert
                             ByRef x_max As Double,       'Länge des Intervalls
                             ByRef x As Double) As Boolean    'Ergebnis x
        Dim Eingrenzung As Double
        Dim alpha As Double
        Dim beta As Double
        Dim x_neu As Double
        Dim y_neu As Double
        Dim gamma As Double

        PegasusMethode = True

        If x_max = 0 Then
            x = 0
            PegasusMethode = False
        Else

            'Startintervall
            Eingrenzung = 0
            ' The start bracket is the whole segment, 0 to x_max.
            alpha = x_max
            beta = a - y
            gamma = a + alpha * (b + (alpha * (c + (alpha * d)))) - y

            ' An endpoint whose residual is negligible against the other end is taken as the root
            ' without iterating.
            If Math.Abs(gamma) < (10 ^ -15 * Math.Abs(beta)) Then
                x = x_max

            ElseIf Math.Abs(beta) < (10 ^ -15 * Math.Abs(gamma)) Then
                x = 0

            ElseIf beta * gamma > 0 Then

                'keine Nullstelle im Intervall eingeschlossen
                PegasusMethode = False
                x = 0
            Else

                ' Runs until the bracket is narrower than 1e-15, taken relative to alpha once alpha
                ' exceeds 1. Each step moves alpha to the secant root.
                While True
                    'Iteration durch Regula Falsi
                    If Math.Abs(alpha - Eingrenzung) < 10 ^ -15 * Math.Max(1.0, Math.Abs(alpha)) Then
                        Exit While
                    End If
                    ' Slope of the secant through both bracket ends; x_neu is where it crosses
                    ' zero.
                    Dim m As Double = (gamma - beta) / (alpha - Eingrenzung)
                    x_neu = alpha - gamma / m

                    'Funktion wird im neuen Punkt ausgewertet
                    y_neu = a + x_neu * (b + x_neu * (c + x_neu * d)) - y

                    ' Sign change between the new point and alpha: the old alpha becomes the other
                    ' bracket end.
                    If y_neu * gamma <= 0 Then

                        'Eingrenzung wird so reduziert,
                        'dass die Nullstelle eingeschlossen bleibt
                        Eingrenzung = alpha
                        alpha = x_neu
                        beta = gamma
                        gamma = y_neu
                    Else

                        alpha = x_neu
                        beta = beta * gamma / (gamma + y_neu)
                        gamma = y_neu
                    End If

                End While

                ' Returns whichever bracket end has the smaller residual.
                If Math.Abs(gamma) <= Math.Abs(beta) Then
                    x = alpha
                Else
                    x = Eingrenzung
                End If

            End If
        End If

    End Function
    ''' <summary>
    ''' Sizes the six coefficient arrays to the knot count, which discards any earlier coefficients,
    ''' and fits X(q) and Y(q) separately over the same knots dblQ; True only if both fits succeed.
    ''' </summary>
    Private Function Interpolation(ByRef s As Spline_Type) As Boolean
        Dim intRows As Integer
        Try
            intRows = UBound(s.dblX)
            ReDim s.dblBX(intRows)
            ReDim s.dblCX(intRows)
            ReDim s.dblDX(intRows)
            ReDim s.dblBY(intRows)
            ReDim s.dblCY(intRows)
            ReDim s.dblDY(intRows)

            Interpolation = False
            If SplineInterpolation(s.dblQ, s.dblX, s.dblBX, s.dblCX, s.dblDX, intRows) Then
                If SplineInterpolation(s.dblQ, s.dblY, s.dblBY, s.dblCY, s.dblDY, intRows) Then
                    Interpolation = True
                End If
            End If

            Return Interpolation
        Catch ex As Exception
            _LastException = ex
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Natural cubic spline through (T(i), y(i)), i = 0 to n, where n is the number of intervals.
    ''' The interior coefficients cs(1..n-1) come from the tridiagonal system h_i c_i + 2(h_i +
    ''' h_(i+1)) c_(i+1) + h_(i+1) c_(i+2) = 3(Δy_(i+1)/h_(i+1) - Δy_i/h_i) with c_0 = c_n = 0; bs
    ''' and dS follow from them. Knots must strictly differ, since each interval length Q(i) is a
    ''' divisor.
    ''' </summary>
    Private Function SplineInterpolation(ByRef T() As Double,
                                         ByRef y() As Double,
                                         ByRef bs() As Double,
                                         ByRef cs() As Double,
                                         ByRef dS() As Double,
                                         ByVal n As Integer) As Boolean
        Dim i As Integer
        Dim h() As Double
        Dim Q() As Double
        Dim a() As Double
        Dim b() As Double
        Dim c() As Double
        Dim d() As Double

        Try
            ReDim a(0 To (n - 2))
            ReDim b(0 To (n - 2))
            ReDim c(0 To (n - 2))
            ReDim d(0 To (n - 2))
            ReDim h(0 To (n - 2))
            ReDim Q(0 To (n - 1))

            ' Interval lengths, here differences of the chord-length parameter.
            For i = 0 To n - 1
                Q(i) = (T(i + 1) - T(i))
            Next

            ' Row i belongs to interior knot i+1: a is the sub-diagonal, b the main diagonal, c
            ' the super-diagonal and d the right-hand side.
            For i = 0 To n - 2
                b(i) = 2 * (Q(i) + (Q(i + 1)))
                c(i) = Q(i + 1)
                a(i) = Q(i)
                d(i) = (3 / Q(i + 1) * (y(i + 2) - y(i + 1))) - (3 / Q(i) * (y(i + 1) - y(i)))
            Next

            ' TridiagonalMatrix takes right-hand side, sub-, super- and main diagonal in that
            ' order, hence d, a, c, b. The solution h covers interior knots 1 to n-1 only; cs(0) =
            ' 0 is the natural end condition. A single interval has no interior knot to solve for.
            If n < 2 OrElse TridiagonalMatrix(d, a, c, b, h, n - 2) Then
                cs(0) = 0
                For i = 1 To n - 1
                    cs(i) = h(i - 1)
                Next

                For i = 0 To n - 2
                    bs(i) = (((y(i + 1) - y(i)) / Q(i)) - (Q(i) / 3 * (cs(i + 1) + (2 * cs(i)))))
                    dS(i) = (cs(i + 1) - cs(i)) / 3 / Q(i)
                Next

                ' The last interval uses cs(n) = 0, which is never written and keeps the 0 from
                ' Interpolation's ReDim. Example with n = 1 (two points): no system is solved,
                ' cs(0) = 0, bs(0) = Δy/Q(0) and dS(0) = 0, giving a straight segment.
                bs(n - 1) = ((y(n) - y(n - 1)) / Q(n - 1)) - (Q(n - 1) / 3 * 2 * (cs(n - 1)))
                dS(n - 1) = -cs(n - 1) / 3 / Q(n - 1)
            Else
                Return False
            End If

            Return True
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Thomas algorithm for a tridiagonal system with unknowns x(0..n): a is the right-hand side, b
    ''' the sub-diagonal (b(0) is not read), c the super-diagonal and d the main diagonal. Forward
    ''' elimination builds pivots p, ratios e = c/p and the reduced right-hand side f; back
    ''' substitution fills x from the bottom up.
    ''' </summary>
    Private Function TridiagonalMatrix(ByRef a() As Double,
                                        ByRef b() As Double,
                                        ByRef c() As Double,
                                        ByRef d() As Double,
                                        ByRef x() As Double,
                                        Optional ByRef n As Integer = 0) As Boolean

        Try

            Dim i As Integer
            Dim p() As Double
            Dim q() As Double
            Dim e() As Double
            Dim f() As Double

            ' 0 selects the full size of d; with three support points SplineInterpolation passes n
            ' - 2 = 0 and UBound(d) is 0 as well, so both readings agree. SplineInterpolation
            ' passes an expression, so the ByRef write does not reach its n.
            If n = 0 Then
                n = UBound(d)
            End If

            ReDim p(n)
            ReDim q(n)
            ReDim e(n)
            ReDim f(n)

            p(0) = d(0)        'p() = Zeilenmultiplikator
            ' A zero first pivot, checked here, or a zero inner pivot, checked in the loop,
            ' returns False.
            If p(0) <> 0 Then
                e(0) = c(0) / p(0)

                For i = 1 To n - 1
                    p(i) = d(i) - (b(i) * e(i - 1))
                    If p(i) = 0 Then Return False
                    e(i) = c(i) / p(i)
                Next i

                ' Last pivot; with n = 0 the single equation needs only p(0).
                If n > 0 Then p(n) = d(n) - (b(n) * e(n - 1))

                f(0) = a(0) / p(0)

                For i = 1 To n
                    f(i) = (a(i) - (b(i) * f(i - 1))) / p(i)
                Next i

                x(n) = f(n)             'Einsetzen von unten nach oben: xi+1 in xi

                For i = n - 1 To 0 Step -1
                    x(i) = f(i) - (e(i) * x(i + 1))
                Next

                Return True 'erfolgreich
            End If

            'Nicht mehr lösbar (Singuläre Verteilung)
            Return False
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function

#End Region

End Class
