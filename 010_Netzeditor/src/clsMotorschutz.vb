' Represents a protective device as a distribution-board object. Its settings live as strings in
' the inherited Param dictionary, and typed accessors convert them through Str and Val. Display
' texts, info rows and tripping times are all derived from those settings. The Parameter indexer
' is the only write path, so changes to Klasse, Einstellwert or Kurzschlussschutz go through its
' change checks and refresh the status. Abschaltzeit_min and Abschaltzeit_max combine an
' instantaneous band around Param_Max times Param_Kurzschlussausloesung with a curve scaled by
' class-dependent factors. The connection checks compare poles times devices with the branch's
' conductors and feed both the error flag and the single-line drawing.
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Media
Imports SyviNor
Imports SyviNor.clsTools
Imports InstromKernel.Anwendung
Imports System.Data.SqlClient
Imports Schutz
Imports Kabel
Imports WPFControls
Imports Netzeditor.clsDef

Public Class clsMotorschutz

    Inherits VerteilerObjekt

    Implements clsObjekt.ILoadSave
    Implements clsDef.ISchutzorgan
    Implements clsObjekt.IVerschaltbar

    ' Klassenparameter ================================================================

    Private Const cParam_Klasse As String = "Klasse"

    ''' <summary>
    ''' Keys of the inherited Param dictionary; cParam_Klasse and cParam_Einstellwert are also
    ''' passed to Translate as display labels in DatenStueckliste and GetInfo.
    ''' </summary>
    Private Const cParam_Einstellwert_verh As String = "Einstellwert_verh"              ' Einstellwert (verhältnis)
    Private Const cParam_Einstellwert_Max As String = "Einstellwert_Max"                ' Einstellwert (max)
    Private Const cParam_Einstellwert As String = "Einstellwert"                        ' Einstellwert (Nennstrom)

    Private Const cParam_Schaltvermoegen As String = "Schaltvermoegen"
    Private Const cParam_Kurzschlussausloesung As String = "Kurzschlussausloesung"
    Private Const cParam_Kurzschlussschutz As String = "Kurzschlussschutz"


    ''' <summary>
    ''' Default factor applied to Param_Max to get the current at which the instantaneous release
    ''' acts, see Strom_Kurzschlussausloesung.
    ''' </summary>
    Private Const cKurzschlussausloesung_Default As Integer = 12

    Public Sub New(Netz As clsNetz, ClassID As enmClassID)

        MyBase.New(Netz, ClassID)

        VerschaltungPruefen = True

        Param(cParam_Klasse) = ""

        Param(cParam_Einstellwert_verh) = "1.6"             ' Default 
        Param(cParam_Einstellwert_Max) = "0"                ' Default 
        ' The set value starts at 0 and the class starts empty, so IstDefiniert stays False until
        ' both are filled in.
        Param(cParam_Einstellwert) = "0"                    ' Default 
        Param(cParam_Schaltvermoegen) = "50000"             ' Default 
        Param(cParam_Kurzschlussausloesung) = cKurzschlussausloesung_Default
        Param(cParam_Kurzschlussschutz) = True

        ' PLEDefault returns 2.5 whatever pole count it is given.
        Me.PLE = PLEDefault(Param_AnzahlPole)

        SetReiheneinbaumodul(True)

    End Sub

    Public ReadOnly Property Bezeichnung As String Implements ISchutzorgan.Bezeichnung
        Get
            ' A blank class gives an empty designation. Otherwise class "10" with Param_Wert 12
            ' yields "MSS(10) " followed by 12 formatted with unit A.
            If Trim(Param_Klasse) = "" Then
                Return ""
            Else
                Return "MSS(" & Param_Klasse & ") " & FormatEinheit(Param_Wert, "A", "", "", "", 5, 0.00000000000000000001, 1)
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property TypBezeichnungImAnlagenplan As String
        Get
            If Me.IstDefiniert Then

                Return Me.Bezeichnung

            Else
                Return ""
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property IstDefiniert As Boolean
        Get
            ' Defined needs a class and a positive set value. A positive release factor is also
            ' required, but only while short-circuit protection is on; with protection off the
            ' factor is not checked.
            Return Not String.IsNullOrEmpty(Param_Klasse) AndAlso Param_Wert > 0 AndAlso (Not Param_Kurzschlussschutz OrElse Param_Kurzschlussausloesung > 0)
        End Get
    End Property

    Public ReadOnly Property DatenStueckliste As String
        Get
            If Param_Klasse = "" Then
                Return Translate("undefiniert")
            Else
                ' The parts-list text joins class, derived minimum, maximum and set value, each
                ' behind its translated label.
                Return Translate(cParam_Klasse) & Param_Klasse & ", " &
                       Translate("Min") & CStr(Param_Min) & ", " &
                       Translate("Max") & Str(Param_Max) & ", " &
                       Translate("Wert") & CStr(Param_Wert)
            End If
        End Get
    End Property

    Public ReadOnly Property MengeStueckliste As Double
        Get
            Return Param_AnzahlGeraete
        End Get
    End Property


    Public Overrides ReadOnly Property BMKArtKuerzel As String
        Get
            Return "Q"
        End Get
    End Property

    Public Overrides ReadOnly Property CanChangeReiheneinbaumodul As Boolean
        Get
            Return True
        End Get
    End Property

    ' Klassenspezifische Eigenschaften/Methoden ========================================

    Default Overrides Public Property Parameter(Name As String) As String
        Get
            Return Param(Name)
        End Get
        Set(ByVal value As String)
            ' Only class, set value and Kurzschlussschutz call RefreshStatus, and each exits early
            ' when the stored string is unchanged. The typed setters below write through here, so
            ' setting Param_Wert or Param_Klasse also refreshes, while Param_Max, Param_Verh and
            ' the others do not.
            Select Case Name
                Case cParam_Klasse
                    If Param(cParam_Klasse) = value Then Exit Property
                    Param(cParam_Klasse) = value

                    Me.RefreshStatus()

                Case cParam_Einstellwert
                    If Param(cParam_Einstellwert) = value Then Exit Property
                    Param(cParam_Einstellwert) = value
                    Me.RefreshStatus()

                Case cParam_Kurzschlussschutz
                    If Param(cParam_Kurzschlussschutz) = value Then Exit Property
                    Param(cParam_Kurzschlussschutz) = value
                    Me.RefreshStatus()
                    SymbolVisual = Nothing
                Case Else
                    ' Names not already present in Param are ignored, so no new keys are ever
                    ' added through this setter.
                    If Param.ContainsKey(Name) Then Param(Name) = value
            End Select
        End Set
    End Property

    Public Property Param_Klasse As String
        Get
            Return Parameter(cParam_Klasse)
        End Get
        Set(ByVal value As String)
            Parameter(cParam_Klasse) = value
        End Set
    End Property


    Public ReadOnly Property Param_Min As Double
        Get
            ' The minimum is derived, not stored: Param_Max / Param_Verh rounded to 5 significant
            ' digits, e.g. 16 / 1.6 = 10. A ratio of 0 or less returns 0 instead of dividing.
            If Param_Verh > 0 Then
                Return ZahlSignifikant(Param_Max / Param_Verh, 5)
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property Param_Max As Double
        Get
            ' Values are written with Str and read with Val, both of which use a period as decimal
            ' separator regardless of culture, so the stored text round-trips. A string without a
            ' leading number reads as 0.
            Return Val(Parameter(cParam_Einstellwert_Max))
        End Get
        Set(ByVal value As Double)
            ' Each numeric setter rounds to 5 significant digits before storing.
            Parameter(cParam_Einstellwert_Max) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Verh As Double
        Get
            Return Val(Parameter(cParam_Einstellwert_verh))
        End Get
        Set(ByVal value As Double)
            Parameter(cParam_Einstellwert_verh) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Wert As Double
        Get
            Return Val(Parameter(cParam_Einstellwert))
        End Get
        Set(ByVal value As Double)
            Parameter(cParam_Einstellwert) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Schaltvermoegen As Double
        Get
            Return Val(Parameter(cParam_Schaltvermoegen))
        End Get
        Set(ByVal value As Double)
            Parameter(cParam_Schaltvermoegen) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Kurzschlussschutz As Boolean
        Get
            ' Stored as the text produced by CStr of a Boolean and converted back with CBool.
            Return CBool(Parameter(cParam_Kurzschlussschutz))
        End Get
        Set(ByVal value As Boolean)
            Parameter(cParam_Kurzschlussschutz) = CStr(value)
        End Set
    End Property

    Public Property Param_Kurzschlussausloesung As Double
        Get
            Return Val(Parameter(cParam_Kurzschlussausloesung))
        End Get
        Set(ByVal value As Double)
            Parameter(cParam_Kurzschlussausloesung) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public ReadOnly Property Schutzeinrichtung_Art As String
        Get
            If Param_Kurzschlussschutz Then

                Return Param_Klasse

            Else

                Return ""

            End If
        End Get
    End Property

    Public ReadOnly Property Nennstrom As String
        Get
            If Param_Klasse = "" Then
                Return ""
            Else
                Return Param_Wert
            End If
        End Get
    End Property

    ' Klassenabstrakte Eigenschaften/Methoden ==========================================

    Public Overrides ReadOnly Property AnzahlPole_min As Integer
        Get
            ' Pole count is fixed at three; with AnzahlGeraete_max of 1, poles times devices in
            ' the connection checks is 3 while Param_AnzahlPole stays within these limits.
            Return 3
        End Get
    End Property

    Public Overrides ReadOnly Property AnzahlPole_max As Integer
        Get
            Return 3
        End Get
    End Property

    Public Overrides ReadOnly Property AnzahlGeraete_max(AnzahlPole As Integer) As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property PLEDefault(AnzahlPole As Integer) As Double
        Get
            Return 2.5
        End Get
    End Property

    Public Function Save(DB As clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Save

        Return clsProjektDB.Save(DB, Me)

    End Function

    Public Function Load(DB As clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Load

        Return clsProjektDB.Load(DB, Me)

    End Function

    Public ReadOnly Property PrintTitel As String

        Get
            ' Formats the set value like the value part of Bezeichnung, differing only in the
            ' fourth FormatEinheit argument; it is drawn as the title beside the single-line
            ' symbol.
            Return FormatEinheit(Param_Wert, "A", "", " ", "", 5, 0.00000000000000000001, 1)
        End Get
    End Property

    Public Overrides Function GetInfo(Position As Short, ByRef ProjektInfo() As stcInfoZeile) As Boolean

        Try

            ' The base call fills the common rows first; this method then sets rows 2 to 5 and 7,
            ' so ProjektInfo must have at least eight entries.
            MyBase.GetInfo(Position, ProjektInfo)

            Dim s_Klasse As String
            Dim s_Ausloesung As String = ""
            Dim s_Einstellwert_Max As String
            Dim s_Einstellwert As String

            ' Without a class the rows are still labelled, but all value texts stay empty.
            If Param_Klasse = "" Then

                s_Klasse = ""
                s_Ausloesung = ""
                s_Einstellwert_Max = ""
                s_Einstellwert = ""

            Else

                s_Klasse = Param_Klasse
                If Param_Kurzschlussschutz Then s_Ausloesung = CStr(Param_Kurzschlussausloesung)
                s_Einstellwert_Max = FormatEinheit(Param_Max, "A", "", " ", "", 5, 0.00000000000000000001, 1)
                s_Einstellwert = FormatEinheit(Param_Wert, "A", "", " ", "", 5, 0.00000000000000000001, 1)

            End If

            SetInfoZeile(ProjektInfo(2), Translate(cParam_Klasse), s_Klasse)
            ' Row 3 is written only while short-circuit protection is on; otherwise it keeps
            ' whatever the base call left there.
            If Param_Kurzschlussschutz Then SetInfoZeile(ProjektInfo(3), "I>> / Imax", s_Ausloesung)
            SetInfoZeile(ProjektInfo(4), Translate("Einstellbereich") & " " & Translate("max"), s_Einstellwert_Max)
            SetInfoZeile(ProjektInfo(5), Translate(cParam_Einstellwert), s_Einstellwert)

            If Not InstromKernel.Anwendung.IstBasisversion Then
                SetInfoZeile(ProjektInfo(7), Translate("Laststrom"), Zweig.PruefenZweig.LaststromInfo)
            End If

            Return True

        Catch ex As Exception
            AppError.Message(ex, False)

            Return False

        End Try

    End Function

    Public ReadOnly Property IstUeberstromSchutz As Boolean Implements ISchutzorgan.IstUeberstromSchutz
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns the longest tripping time for a current. Above Ausloesestrom_max, which is 1.2 times
    ''' the release current, the instantaneous release gives 0.01, or -1 during a selectivity check.
    ''' Above Param_Wert the curve 13.5 / (Strom / Param_Wert − 1) × Tp_max applies, floored at
    ''' 5.001. Otherwise -1 means no trip. Example: Param_Wert 10, class "10", Strom 20 gives 13.5 /
    ''' 1 × 4.59 = 61.965.
    ''' </summary>
    Public Function Abschaltzeit_max(Strom As Double, Optional SelektivitaetsPruefung As Boolean = False) As Double Implements ISchutzorgan.Abschaltzeit_max

        If Param_Kurzschlussschutz And Strom_Kurzschlussausloesung > 0 AndAlso Strom > Ausloesestrom_max Then
            Return CDbl(IIf(SelektivitaetsPruefung, -1, 0.01))
        ElseIf Strom > Param_Wert Then
            Return Math.Max((13.5 / ((Strom / Param_Wert) - 1)) * Tp_max, 5.001)
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Lower counterpart: the instantaneous band starts at Ausloesestrom_min, 0.8 times the release
    ''' current, and the curve uses Tp_min, floored at 0.01. With Param_Max 16, factor 12 and
    ''' Param_Wert 10 the release current is 192. A current of 200 then gives 0.01 here, while
    ''' Abschaltzeit_max, whose limit is 230.4, still uses the curve and returns its 5.001 floor.
    ''' </summary>
    Public Function Abschaltzeit_min(Strom As Double, Optional SelektivitaetsPruefung As Boolean = False) As Double Implements ISchutzorgan.Abschaltzeit_min

        If Param_Kurzschlussschutz And Strom_Kurzschlussausloesung > 0 AndAlso Strom > Ausloesestrom_min() Then
            Return CDbl(IIf(SelektivitaetsPruefung, -1, 0.01))
        ElseIf Strom > Param_Wert Then
            Return Math.Max((13.5 / ((Strom / Param_Wert) - 1)) * Tp_min, 0.01)
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Returns -1 when short-circuit protection is off or the release current is not positive, the
    ''' same rule Ausloesestrom_max applies with 1.2 instead of 0.8.
    ''' </summary>
    Private Function Ausloesestrom_min() As Double

        If Param_Kurzschlussschutz And Strom_Kurzschlussausloesung > 0 Then
            Return 0.8 * Strom_Kurzschlussausloesung ' wie berechnung Fehlerstrombetrachtung
        Else
            Return -1
        End If

    End Function

    Public ReadOnly Property Ausloesestrom_max() As Double
        Get

            If Param_Kurzschlussschutz And Strom_Kurzschlussausloesung > 0 Then
                Return 1.2 * Strom_Kurzschlussausloesung ' wie berechnung Fehlerstrombetrachtung
            Else
                Return -1
            End If
        End Get
    End Property


    ''' <summary>
    ''' Current at which the instantaneous release acts, e.g. Param_Max 16 × factor 12 = 192.
    ''' </summary>
    Private ReadOnly Property Strom_Kurzschlussausloesung As Double
        Get
            Return Param_Max * Param_Kurzschlussausloesung
        End Get
    End Property

    ''' <summary>
    ''' Curve factor for the lower time, keyed by the class string. An unknown class gives -1, which
    ''' makes the curve negative, so Abschaltzeit_min falls back to its 0.01 floor.
    ''' </summary>
    Private ReadOnly Property Tp_min As Double
        Get
            Select Case Param_Klasse
                Case "10A"
                    Return 0.92
                Case "10"
                    Return 1.84
                Case "20"
                    Return 2.76
                Case "30"
                    Return 4.13
                Case "40"
                    Return 6.2
                Case Else
                    Return -1
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Curve factor for the upper time. An unknown class gives -1, so Abschaltzeit_max falls back
    ''' to its 5.001 floor.
    ''' </summary>
    Private ReadOnly Property Tp_max As Double
        Get
            Select Case Param_Klasse
                Case "10A"
                    Return 4.59
                Case "10"
                    Return 4.59
                Case "20"
                    Return 9.19
                Case "30"
                    Return 13.78
                Case "40"
                    Return 18.37
                Case Else
                    Return -1
            End Select
        End Get
    End Property

    Public ReadOnly Property SchutzorganNennstrom As Double Implements clsDef.ISchutzorgan.SchutzorganNennstrom
        Get
            Return Param_Wert
        End Get
    End Property

    Public ReadOnly Property SchutzorganCharakteristik As String Implements ISchutzorgan.SchutzorganCharakteristik
        Get
            Return "????"
        End Get
    End Property

    ''' <summary>
    ''' Both nominal-current properties return Param_Wert; there is no separate maximum.
    ''' </summary>
    Public ReadOnly Property SchutzorganNennstrom_max As Double Implements ISchutzorgan.SchutzorganNennstrom_max
        Get
            Return Param_Wert
        End Get
    End Property

    ''' <summary>
    ''' Selectivity state and reference device are plain storage with no logic of their own here.
    ''' </summary>
    Private _SelektivitaetStatus As enmSelektivitaetStatus

    Public Property SelektivitaetStatus As enmSelektivitaetStatus Implements ISchutzorgan.SelektivitaetStatus
        Get
            Return _SelektivitaetStatus
        End Get
        Set(value As enmSelektivitaetStatus)
            _SelektivitaetStatus = value
        End Set
    End Property

    Private _SelektivitaetBezugsSchutzorgan As ISchutzorgan

    Public Property SelektivitaetBezugsSchutzorgan As clsDef.ISchutzorgan Implements clsDef.ISchutzorgan.SelektivitaetBezugsSchutzorgan
        Get
            Return _SelektivitaetBezugsSchutzorgan
        End Get
        Set(value As ISchutzorgan)
            _SelektivitaetBezugsSchutzorgan = value
        End Set
    End Property


    ''' <summary>
    ''' Error when poles times devices is below the branch's outer conductors, e.g. 2 poles × 1
    ''' device against 3 outer conductors gives 2 &lt; 3.
    ''' </summary>
    Public Function HatVerschaltungsfehler(verschaltung As clsVerschaltung) As Boolean Implements IVerschaltbar.HatVerschaltungsfehler

        Return Param_AnzahlPole * Param_AnzahlGeraete < verschaltung.AnzahlAussenleiter

    End Function

    Public Function IsVerschaltungMehrdeutig(verschaltung As clsVerschaltung) As Boolean Implements IVerschaltbar.IsVerschaltungMehrdeutig

        ' Ambiguous when there are more poles than outer plus neutral conductors, e.g. 3 poles on
        ' a branch with 1 outer and 1 neutral conductor gives 3 > 2.
        Return Param_AnzahlPole * Param_AnzahlGeraete > verschaltung.AnzahlAussenleiter + verschaltung.AnzahlNeutralleiter

    End Function

    Private _VerschaltungPrufen As Boolean

    ''' <summary>
    ''' Schalter zur Einstellung ob ein Verschaltungsfehler berücksichtigt werden soll.
    ''' </summary>
    Public Property VerschaltungPruefen As Boolean Implements IVerschaltbar.VerschaltungPruefen
        Get
            Return _VerschaltungPrufen
        End Get
        Set(value As Boolean)
            _VerschaltungPrufen = value
        End Set
    End Property

    Protected Overrides Sub UpdateVisualVAP(dc As System.Windows.Media.DrawingContext)
        ' Draws the compact symbol with all vertical positions as fractions of VAPHoehe: half
        ' frame, white band with grey dot and stroke, connection circles, label, two-line name and
        ' BMK.
        Dim AnzahlPole As Integer = Param_AnzahlPole

        ' Rahmen zeichnen
        DrawHalbrahmenVAP(dc, 0, 0)

        ' Darstellung reklosernd (Raster):
        dc.DrawRectangle(Brushes.White,
                         VAPPen,
                         New Rect(0, 0.3 * VAPHoehe, VAPBreite, 0.4 * VAPHoehe))
        dc.DrawEllipse(Brushes.Gray,
                       VAPPen,
                       New Point(VAPBreite / 3, 0.45 * VAPHoehe),
                       4, 4)
        dc.DrawLine(VAPPenStrong,
                    New Point(VAPBreite / 3, 0.45 * VAPHoehe),
                    New Point(VAPBreite / 3 + 6, 0.45 * VAPHoehe + 6))

        DrawAnschlusskreise(dc, AnzahlPole)

        WPFControls.DrawTextCentered(dc,
                         "MSS",
                         New Point(0, 0.55 * VAPHoehe),
                         VAPBreite,
                         FontWeights.Bold,
                         7,
                         False)

        drawNameZweizeilig(dc,
                           New Point(0, 0.7 * VAPHoehe),
                           New Point(0, 0.7 * VAPHoehe + 7),
                           VAPBreite,
                           6,
                           FontWeights.Bold,
                           TextAlignment.Center)

        DrawBMK(dc, 0.7 * VAPHoehe + 17)

    End Sub

    Public Overrides ReadOnly Property SLPHasVisual As Boolean
        Get
            Return True
        End Get
    End Property


    Protected Overrides ReadOnly Property SLPHatFehler As Boolean
        Get
            ' Either connection problem marks the single-line symbol as faulty.
            Return HatVerschaltungsfehler(Zweig.Verschaltung) OrElse IsVerschaltungMehrdeutig(Zweig.Verschaltung)
        End Get
    End Property

    Protected Overrides Sub UpdateVisualSLP(dc As System.Windows.Media.DrawingContext, info As clsObjekt.SLPUpdateInfo)
        ' When connected from above, the conductors are drawn inside a mirror transform, which is
        ' popped before the texts so they are not mirrored.
        Dim obenrum As Boolean = SLPIsObenAngeschlossen
        ' nPhasOut keeps the first outer conductor's index (-1 until one is seen), and nPhasIn
        ' ends as the last one; both feed the dashed link after the loop.
        Dim nPhasOut As Integer = -1
        Dim nPhasIn As Integer = 0

        If obenrum Then pushSpiegeltransform(dc)

        ' Anschlusskreise zeichnen
        For Each i In Zweig.Verschaltung.GetLeiterInfo
            If i.IsPE Then Continue For

            ' Conductors are laid out 20 units apart by index; PE is not drawn at all.
            Dim xi As Double = i.Index * 20
            If Not i.IsL Then
                dc.DrawLine(xi, 0, xi, 100, SLPLinePen)
            Else
                nPhasIn = i.Index
                ' An outer conductor gets an open contact: a gap from 35 to 65 bridged by a
                ' slanted line starting 15 units to the left.
                dc.DrawLine(xi, 0, xi, 35, SLPLinePen)
                dc.DrawLine(xi - 15, 35, xi, 65, SLPLinePen)
                dc.DrawLine(xi, 65, xi, 100, SLPLinePen)

                ' Only the first outer conductor gets the arrow tip and the small stepped path
                ' starting at (xi − 11, 42), rotated by 150 degrees about that start point.
                If nPhasOut = -1 Then
                    nPhasOut = i.Index
                    clsSicherung.DrawPfeilSpitzeSLP(dc, xi - 7.5, 50, SLPLinePenLight)
                    Dim RCB As New PathGeometry
                    Dim S As New Point(xi - 11, 42)
                    Dim PF As New PathFigure
                    With PF
                        .IsClosed = False
                        .StartPoint = S
                        .Segments.Add(New LineSegment(New Point(S.X + 4, S.Y), True))
                        .Segments.Add(New LineSegment(New Point(S.X + 4, S.Y + 5), True))
                        .Segments.Add(New LineSegment(New Point(S.X + 9, S.Y + 5), True))
                        .Segments.Add(New LineSegment(New Point(S.X + 9, S.Y), True))
                        .Segments.Add(New LineSegment(New Point(S.X + 13, S.Y), True))
                    End With
                    RCB.Figures.Add(PF)
                    RCB.Transform = New RotateTransform(150, S.X, S.Y)
                    dc.DrawGeometry(Nothing, SLPLinePenLight, RCB)
                End If
            End If
        Next

        If obenrum Then popSpiegeltransform(dc)

        ' With several outer conductors a dashed line at y 50 links the contacts of the first and
        ' the last. For example, indices 1 and 3 give x from 14.5 to 50.5.
        If nPhasOut <> nPhasIn Then
            dc.DrawLine(nPhasOut * 20 - 7.5 + 2, 50, nPhasIn * 20 - 7.5 - 2, 50, SLPTheme.PenDot)
        End If

        DrawTextEx(dc, PrintTitel, New Point(110, 50), 85, FontWeights.Normal, Brushes.Black, SLPTheme.FontSizeElement, TextAlignment.Left, False)
        ' BMK is cut to 50 characters and shown above the title.
        If Not String.IsNullOrWhiteSpace(BMK) Then
            DrawTextEx(dc, Microsoft.VisualBasic.Left(BMK, 50), New Point(110, 20), 85, FontWeights.Normal, Brushes.Black, SLPTheme.FontSizeElement, TextAlignment.Left, False)
        End If

        ' The pole-count message takes precedence: returning here stops the ambiguity message from
        ' being drawn over the same spot at (110, 80).
        If HatVerschaltungsfehler(Zweig.Verschaltung) Then
            DrawTextEx(dc, "Ungültige Polzahl", New Point(110, 80), 150, FontWeights.Bold, Brushes.Red, SLPTheme.FontSizeElement, TextAlignment.Left, False)
            Return
        End If
        If IsVerschaltungMehrdeutig(Zweig.Verschaltung) Then
            DrawTextEx(dc, "Anschluss mehrdeutig", New Point(110, 80), 150, FontWeights.Bold, Brushes.Red, SLPTheme.FontSizeElement, TextAlignment.Left, False)
        End If
    End Sub


End Class
