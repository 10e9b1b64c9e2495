' Models a protective switching element whose settings are all kept as text in the inherited Param
' store. The constructor seeds every key, the typed Param_ properties convert with Val and Str,
' and the Parameter setter accepts only keys that already exist. Abschaltzeit_min derives a trip
' time from the selected enmSchutzTyp by combining a two-step UMZ curve with an inverse AMZ curve,
' and the nominal-current properties pick their values by the same type. The connection checks
' compare pole count times device count against the Verschaltung of Zweig, and both drawing
' routines reuse those checks and PrintTitel. Changing the protection type refreshes the status
' and drops SymbolVisual so that the symbol is built again.
Option Explicit On
Option Strict On

Imports WPFControls
Imports System.Windows
Imports System.Windows.Media
Imports SyviNor
Imports InstromKernel

Partial Public Class clsLeistungsschalter
    Inherits VerteilerObjekt
    Implements clsObjekt.ILoadSave, clsDef.ISchutzorgan, clsObjekt.IVerschaltbar

    ''' <summary>
    ''' PLEDefault returns this value for any pole count, and the constructor uses it to set PLE.
    ''' </summary>
    Private _PLEDefault As Double = 3.0R

    ' Eigenschaften des Elements
    Private Const cParam_SchutzTyp As String = "SchutzTyp"
    Private Const cParam_I_Bemessung As String = "I_Bemessung"
    Private Const cParam_I_Bezug As String = "I_Bezug"
    Private Const cParam_UMZ_Ix As String = "UMZ_Ix"
    Private Const cParam_UMZ_tx_s As String = "UMZ_tx_s"
    Private Const cParam_UMZ_Ixx As String = "UMZ_Ixx"
    Private Const cParam_UMZ_txx_ms As String = "UMZ_txx_ms"
    Private Const cParam_AMZ_alpha As String = "AMZ_alpha"
    Private Const cParam_AMZ_k As String = "AMZ_k"
    ' Baustromverteilerelement
    Private Const cParam_Baustromverteilerelement As String = "Baustromverteilerelement"

    Private _FillColor As System.Windows.Media.Color = Colors.White

    ''' <summary>
    ''' Every parameter key is seeded here before anything else writes to it, because the Parameter
    ''' setter drops any name other than SchutzTyp that is not already in Param. Writing Param
    ''' directly also skips the RefreshStatus call the setter makes for SchutzTyp. The defaults give
    ''' an undefined device (IstDefiniert is False) whose UMZ and AMZ values are ready as soon as a
    ''' type is chosen.
    ''' </summary>
    Sub New(Netz As clsNetz)
        MyBase.New(Netz, clsDef.enmClassID.Leistungsschalter)

        VerschaltungPruefen = True

        ' Initialisierungen
        Param(cParam_SchutzTyp) = CStr(enmSchutzTyp.schutzUndefiniert)
        Param(cParam_I_Bemessung) = "100" ' I.B.
        Param(cParam_I_Bezug) = "100"
        Param(cParam_UMZ_Ix) = "100"
        Param(cParam_UMZ_tx_s) = "10"
        Param(cParam_UMZ_Ixx) = "500"
        Param(cParam_UMZ_txx_ms) = "300"
        Param(cParam_AMZ_alpha) = "0.02"
        Param(cParam_AMZ_k) = "0.14"

        Param(cParam_Baustromverteilerelement) = "False"

        ' PLE is set after the parameters, so PLEDefault sees the current Param_AnzahlPole,
        ' although this class returns the same value for any count.
        PLE = PLEDefault(Param_AnzahlPole)

        ' Vorbereitung für Einbau im Reihen
        SetReiheneinbaumodul(True)
    End Sub

    ''' <summary>
    ''' Returns the same letter as GetGeraeteKennung and BMKArtKuerzel.
    ''' </summary>
    ReadOnly Property GeraeteKennung As String
        Get
            Return ("Q")
        End Get
    End Property

    Shared ReadOnly Property GetGeraeteKennung As String
        Get
            Return ("Q")
        End Get
    End Property

    ''' <summary>
    ''' True only when a type is selected and the nominal current is positive. For example, UMZ with
    ''' UMZ_Ix set to 0 gives SchutzorganNennstrom 0 and so counts as undefined.
    ''' </summary>
    Overrides ReadOnly Property IstDefiniert As Boolean
        Get
            Return SchutzorganNennstrom > 0 AndAlso Param_SchutzTyp <> enmSchutzTyp.schutzUndefiniert
        End Get
    End Property

    Overrides ReadOnly Property TypBezeichnungImAnlagenplan As String
        ' e.g. "12000/10000A"
        Get
            If IstDefiniert Then
                Return (clsTools.FormatEinheit(Param_I_Bemessung, "", , , , 3) & "/" &
                        clsTools.FormatEinheit(Param_I_Bezug, "", , , , 3) & "A")
            End If
            Return ("---")
        End Get
    End Property

    ReadOnly Property Bezeichnung() As String Implements clsDef.ISchutzorgan.Bezeichnung
        Get
            ' PrintTitel and the Typ row of the info view reuse this text.
            Return (TypString)
        End Get
    End Property
    ReadOnly Property TypString As String
        Get
            ' Any type code outside 1 to 3, 0 included, reads as undefined.
            Select Case Param_SchutzTyp
                Case enmSchutzTyp.schutzUMZ
                    Return "UMZ"
                Case enmSchutzTyp.schutzAMZ
                    Return "AMZ"
                Case enmSchutzTyp.schutzUMZ_AMZ
                    Return "UMZ/AMZ"
                Case Else
                    Return "undefiniert"
            End Select
        End Get
    End Property
    ReadOnly Property ZusatzString() As String
        Get
            Dim szIBem As String
            Dim szIb As String
            szIBem = clsTools.FormatEinheit(Param_I_Bemessung, "A", , " ", , 3)
            szIb = clsTools.FormatEinheit(Param_I_Bezug, "A", , " ", , 3)
            ' This text is appended to TypString for the parts list; it is empty for an undefined
            ' type, so the list then shows only "undefiniert".
            Select Case Param_SchutzTyp
                Case enmSchutzTyp.schutzUMZ, enmSchutzTyp.schutzAMZ, enmSchutzTyp.schutzUMZ_AMZ
                    Return (", IBem = " & szIBem & ", IBezug = " & szIb)
                Case Else
                    Return ("")
            End Select
        End Get
    End Property

    ' Hier wird der Strom gemeldet, bei dem die Langzeitverzögerung in die Kurzzeitverzögerung
    ' übergeht
    ReadOnly Property Ixx() As Double
        Get
            ' Returns -1 for AMZ-only and undefined types, which have no UMZ_Ixx step;
            ' Ausloesestrom_max passes this value on unchanged.
            Select Case Param_SchutzTyp
                Case enmSchutzTyp.schutzUMZ, enmSchutzTyp.schutzUMZ_AMZ
                    Return Param_UMZ_Ixx
                Case Else
                    Return -1
            End Select
        End Get
    End Property

    ' für Lastflussberechnung - Überstromschutz
    ReadOnly Property MaxStrom_Betrieb() As Double
        Get
            ' Uses the UMZ pickup or the Bemessung current, and the smaller of the two for the
            ' combined type; for example, Ix 100 and Bemessung 80 give 80. An undefined type gives
            ' 0 here, whereas SchutzorganNennstrom_max gives -1 but otherwise returns the same
            ' values.
            Select Case Param_SchutzTyp
                Case enmSchutzTyp.schutzUMZ
                    Return Param_UMZ_Ix
                Case enmSchutzTyp.schutzAMZ
                    Return Param_I_Bemessung
                Case enmSchutzTyp.schutzUMZ_AMZ
                    Return Math.Min(Param_UMZ_Ix, Param_I_Bemessung)
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ' für GetInfo
    Overloads ReadOnly Property PrintTitel() As String
        Get
            Return Bezeichnung
        End Get
    End Property

    ' für Stückliste
    ReadOnly Property DatenStueckliste As String
        Get
            Return (TypString & ZusatzString)
        End Get
    End Property

    Property FillColor() As Color
        Get
            Return _FillColor
        End Get
        Set(value As Color)
            _FillColor = value
        End Set
    End Property

    ' für Stückliste
    ReadOnly Property MengeStueckliste As Double
        Get
            Return Param_AnzahlGeraete
        End Get
    End Property

    Public Overrides ReadOnly Property CanChangeReiheneinbaumodul As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Reads pass straight through to Param. A write to SchutzTyp is stored, but RefreshStatus is
    ''' called and SymbolVisual cleared only when the text actually changes, so assigning the same
    ''' type again does nothing. Any other name is stored only if the key already exists; unknown
    ''' names are dropped silently.
    ''' </summary>
    Default Overrides Property Parameter(Name As String) As String
        Get
            Return Param(Name)
        End Get
        Set(value As String)
            Select Case Name
                Case cParam_SchutzTyp
                    If Param(cParam_SchutzTyp) <> value Then
                        Param(cParam_SchutzTyp) = value
                        RefreshStatus()
                        SymbolVisual = Nothing
                    End If
                Case Else
                    If Param.ContainsKey(Name) Then
                        Param(Name) = value
                    End If
            End Select
        End Set
    End Property

    Property Param_SchutzTyp As enmSchutzTyp
        Get
            ' The type is kept as its integer text, "0" to "3". CInt throws on non-numeric text,
            ' so anything that writes this key must store a number.
            Return CType(CInt(Me.Parameter(cParam_SchutzTyp)), enmSchutzTyp)
        End Get
        Set(value As enmSchutzTyp)
            Me.Parameter(cParam_SchutzTyp) = CStr(value)
        End Set
    End Property
    ''' <summary>
    ''' Val reads the leading number with '.' as the decimal separator regardless of culture, and
    ''' gives 0 for non-numeric text. Str writes the same invariant form, with a leading space for
    ''' non-negative values that Val skips. The setter first passes the value through
    ''' clsTools.ZahlSignifikant with 5. The following Param_ properties repeat this pattern.
    ''' </summary>
    Property Param_I_Bemessung As Double
        Get
            Return (Val(Parameter(cParam_I_Bemessung)))
        End Get
        Set(value As Double)
            Parameter(cParam_I_Bemessung) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property
    Property Param_I_Bezug As Double
        Get
            Return (Val(Parameter(cParam_I_Bezug)))
        End Get
        Set(value As Double)
            Parameter(cParam_I_Bezug) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property
    Property Param_UMZ_Ix As Double
        Get
            Return (Val(Parameter(cParam_UMZ_Ix)))
        End Get
        Set(value As Double)
            Parameter(cParam_UMZ_Ix) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property
    Property Param_UMZ_tx_s As Double
        Get
            Return (Val(Parameter(cParam_UMZ_tx_s)))
        End Get
        Set(value As Double)
            Parameter(cParam_UMZ_tx_s) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property
    Property Param_UMZ_Ixx As Double
        Get
            Return (Val(Parameter(cParam_UMZ_Ixx)))
        End Get
        Set(value As Double)
            Parameter(cParam_UMZ_Ixx) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property
    Property Param_UMZ_txx_ms As Double
        Get
            Return (Val(Parameter(cParam_UMZ_txx_ms)))
        End Get
        Set(value As Double)
            Parameter(cParam_UMZ_txx_ms) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property
    Property Param_AMZ_Alpha As Double
        Get
            Return (Val(Parameter(cParam_AMZ_alpha)))
        End Get
        Set(value As Double)
            Parameter(cParam_AMZ_alpha) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property
    Property Param_AMZ_k As Double
        Get
            Return (Val(Parameter(cParam_AMZ_k)))
        End Get
        Set(value As Double)
            Parameter(cParam_AMZ_k) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property

    ''' <summary>
    ''' Ignores AnzahlPole and always returns _PLEDefault.
    ''' </summary>
    Overrides ReadOnly Property PLEDefault(AnzahlPole As Integer) As Double
        Get
            Return _PLEDefault
        End Get
    End Property

    ''' <summary>
    ''' Together with AnzahlPole_max and AnzahlGeraete_max, these are the limits this class reports:
    ''' 3 or 4 poles and a single device.
    ''' </summary>
    Overrides ReadOnly Property AnzahlPole_min As Integer
        Get
            Return 3
        End Get
    End Property

    Overrides ReadOnly Property AnzahlPole_max As Integer
        Get
            Return 4
        End Get
    End Property

    Overrides ReadOnly Property AnzahlGeraete_max(AnzahlPole As Integer) As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property BMKArtKuerzel As String
        Get
            Return "Q"
        End Get
    End Property

    Property Param_Baustromverteilerelement As Boolean
        Get
            ' CType from String to Boolean accepts the "True" and "False" written by CStr, as well
            ' as numeric text; any other text throws.
            Return CType(Parameter(cParam_Baustromverteilerelement), Boolean)
        End Get
        Set(value As Boolean)
            Parameter(cParam_Baustromverteilerelement) = CStr(value)
        End Set
    End Property


    '#######################################################################################################
    '#######################################################################################################
    ' Implements clsObjekt.ILoadSave

    Overloads Function Save(DB As SyviNor.clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Save
        ' Persistence is delegated entirely to clsProjektDB, which receives this object.
        Return clsProjektDB.Save(DB, Me)
    End Function

    Overloads Function Load(DB As SyviNor.clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Load
        Return clsProjektDB.Load(DB, Me)
    End Function
    '#######################################################################################################
    '#######################################################################################################

    '#######################################################################################################
    '#######################################################################################################
    ' GetInfo

    Overrides Function GetInfo(Position As Short, ByRef ProjektInfo() As clsDef.stcInfoZeile) As Boolean
        ' The base rows are filled first; rows 2, 3 and 4, and row 7 outside the basic version,
        ' are then overwritten, so ProjektInfo must reach index 7. Any exception is reported
        ' without being rethrown and turns into False.
        Try

            MyBase.GetInfo(Position, ProjektInfo)
            Return GetInfoLeistungsschalter(ProjektInfo)

        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    Private Function GetInfoLeistungsschalter(ByRef ProjektInfo() As clsDef.stcInfoZeile) As Boolean
        Try
            Dim SchutztypText As String = ""
            Dim szI_Bemessung As String = ""
            Dim szI_Bezug As String = ""

            ' An undefined device still gets its three rows, but with empty values.
            If IstDefiniert Then
                SchutztypText = Bezeichnung
                szI_Bemessung = clsTools.FormatEinheit(Param_I_Bemessung, "A", , " ", , 3)
                szI_Bezug = clsTools.FormatEinheit(Param_I_Bezug, "A", , " ", , 3)
            End If

            SetInfoZeile(ProjektInfo(2), Anwendung.Translate("Typ"), SchutztypText)
            SetInfoZeile(ProjektInfo(3), Anwendung.Translate("Bemessungsstrom"), szI_Bemessung)
            SetInfoZeile(ProjektInfo(4), Anwendung.Translate("Bezugsstrom"), szI_Bezug)
            If Not Anwendung.IstBasisversion Then
                ' The load-current text comes from the check object of Zweig.
                SetInfoZeile(ProjektInfo(7), Anwendung.Translate("Laststrom"), Zweig.PruefenZweig.LaststromInfo())
            End If

            Return True

        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    '#######################################################################################################
    '#######################################################################################################

#Region "Implementation von clsDef.ISchutzorgan"

    ''' <summary>
    ''' Always True, whatever the type, so every instance counts as overcurrent protection.
    ''' </summary>
    ReadOnly Property IstUeberstromSchutz As Boolean Implements clsDef.ISchutzorgan.IstUeberstromSchutz
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Typ-Kennlinie des Leistungsschalters -  Berechnung nach UMZ und/oder AMZ
    ''' </summary>
    ''' <param name="Strom">Eingabewert [kA]</param>
    ''' <param name="SelektivitaetsPruefung">Wenn True, wird die In.Selektivität des Objekts geprüft. 
    ''' In diesem Fall darf als Strom NICHT der minimale Ausschaltstrom übergeben werden.</param>
    ''' <returns>Ausgabewert [Sekunden]; Bei Eingabe unterhalb der Kennlinie (Aufschalten oder Ausschalten) wird -1 zurückgegeben</returns>
    Function Abschaltzeit_max(Strom As Double,
            Optional SelektivitaetsPruefung As Boolean = False) As Double _
            Implements clsDef.ISchutzorgan.Abschaltzeit_max
        ' Forwards to Abschaltzeit_min without SelektivitaetsPruefung, so the maximum and minimum
        ' trip times follow one single curve.
        Return Abschaltzeit_min(Strom, False)
    End Function
    ''' <summary>
    ''' Typ-Kennlinie des Leistungsschalters -  Berechnung nach UMZ und/oder AMZ
    ''' </summary>
    ''' <param name="Strom">Eingabewert [kA]</param>
    ''' <param name="SelektivitaetsPruefung">Wenn True, wird die In.Selektivität des Objekts geprüft. 
    ''' In diesem Fall darf als Strom NICHT der maximale Ausschaltstrom übergeben werden.</param>
    ''' <returns>Ausgabewert [Sekunden]; Bei Eingabe unterhalb der Kennlinie (Aufschalten oder Ausschalten) wird -1 zurückgegeben</returns>
    Function Abschaltzeit_min(Strom As Double,
            Optional SelektivitaetsPruefung As Boolean = False) As Double _
            Implements clsDef.ISchutzorgan.Abschaltzeit_min
        ' All three start at -1, the "no trip" result that is returned for an undefined type, for
        ' a current below both curves, or after an exception.
        Dim tAMZ As Double = -1
        Dim tUMZ As Double = -1
        Dim res As Double = -1

        Try
            ' Ausgabe -1, wenn kein Parameter definiert

            If Param_SchutzTyp = enmSchutzTyp.schutzUndefiniert Then
                Return (res)
            End If

            If Param_SchutzTyp = enmSchutzTyp.schutzUMZ OrElse
            Param_SchutzTyp = enmSchutzTyp.schutzUMZ_AMZ Then
                ' Definite-time steps: at or above UMZ_Ixx the short delay in ms is converted to
                ' s, and at or above UMZ_Ix the long delay in s applies. With the defaults, 600
                ' gives 0.3 s and 200 gives 10 s.
                If Strom >= Param_UMZ_Ixx Then
                    tUMZ = Param_UMZ_txx_ms / 1000
                ElseIf Strom >= Param_UMZ_Ix Then
                    tUMZ = Param_UMZ_tx_s
                Else
                    ' Below UMZ_Ix, a very large positive time stands for no UMZ trip. Because it
                    ' is positive, the AMZ comparison below can still take the smaller value. For
                    ' example, 50 with the defaults gives 1E10 for pure UMZ.
                    tUMZ = 10000000000.0R
                End If
                res = tUMZ
            End If
            If Param_SchutzTyp = enmSchutzTyp.schutzAMZ OrElse
            Param_SchutzTyp = enmSchutzTyp.schutzUMZ_AMZ Then
                'https://de.wikipedia.org/wiki/Stromzeit-Kennlinie
                ' t = k/(I/In)^alpha -1; MIT k=0,14 s und α=0,02
                ' t = (k*In^alpha)/(I^alpha – In^alpha); MIT k=0,14 s und α=0,02
                tAMZ = Param_AMZ_k / (Math.Pow(Strom / Param_I_Bezug, Param_AMZ_Alpha) - 1)
                ' Only a positive AMZ time counts. In the combined type the smaller time wins: at
                ' 600, UMZ 0.3 s beats AMZ 3.84 s, while at 200, UMZ 10 s stays ahead of AMZ 10.03
                ' s.
                If tAMZ > 0 Then
                    If res > 0 Then
                        If tAMZ < res Then
                            res = tAMZ
                        End If
                    Else
                        res = tAMZ
                    End If
                End If
            End If

            Return (res)

        Catch ex As Exception
            AppError.Message(ex, False)
            Return -1
        End Try
    End Function

    ReadOnly Property SchutzorganNennstrom() As Double _
            Implements clsDef.ISchutzorgan.SchutzorganNennstrom
        Get
            ' Reference current of the characteristic: the UMZ pickup, I_Bezug, or the smaller of
            ' the two for the combined type (Bezug 100 and Ix 120 give 100). The -1 for an
            ' undefined type makes IstDefiniert False.
            Select Case Param_SchutzTyp
                Case enmSchutzTyp.schutzUMZ
                    Return Param_UMZ_Ix
                Case enmSchutzTyp.schutzAMZ
                    Return Param_I_Bezug
                Case enmSchutzTyp.schutzUMZ_AMZ
                    Return Math.Min(Param_I_Bezug, Param_UMZ_Ix)
                Case Else
                    Return (-1)
            End Select
        End Get
    End Property
    ReadOnly Property SchutzorganCharakteristik() As String Implements clsDef.ISchutzorgan.SchutzorganCharakteristik
        Get
            Return "????"
        End Get
    End Property

    ReadOnly Property SchutzorganNennstrom_max() As Double Implements clsDef.ISchutzorgan.SchutzorganNennstrom_max
        Get
            ' Same choice as SchutzorganNennstrom, except that I_Bemessung takes the place of
            ' I_Bezug.
            Select Case Param_SchutzTyp
                Case enmSchutzTyp.schutzUMZ
                    Return Param_UMZ_Ix
                Case enmSchutzTyp.schutzAMZ
                    Return Param_I_Bemessung
                Case enmSchutzTyp.schutzUMZ_AMZ
                    Return Math.Min(Param_UMZ_Ix, Param_I_Bemessung)
                Case Else
                    Return (-1)
            End Select
        End Get
    End Property

    Property SelektivitaetStatus() As clsDef.enmSelektivitaetStatus Implements clsDef.ISchutzorgan.SelektivitaetStatus

    Property SelektivitaetBezugsSchutzorgan() As clsDef.ISchutzorgan Implements clsDef.ISchutzorgan.SelektivitaetBezugsSchutzorgan

    ReadOnly Property Ausloesestrom_max() As Double
        Get
            Return Ixx
        End Get
    End Property

#End Region ' Implementation von clsDef.ISchutzorgan

#Region "Verschaltung"
    ''' <summary>
    ''' Error when poles times devices cannot cover all outer conductors. The neutral need not be
    ''' switched, so 3 poles on L1-L3+N is no error.
    ''' </summary>
    Function HatVerschaltungsfehler(verschaltung As clsVerschaltung) As Boolean Implements clsObjekt.IVerschaltbar.HatVerschaltungsfehler
        ' Anzahl Pole zu gering
        Return Param_AnzahlPole * Param_AnzahlGeraete < verschaltung.AnzahlAussenleiter
    End Function

    ''' <summary>
    ''' Ambiguous when there are more poles than conductors to attach. For example, 4 poles on a
    ''' branch with 3 outer conductors and no neutral gives 4 &gt; 3, while with a neutral 4 &gt; 4
    ''' is False. A pole count from outer up to outer plus neutral is accepted by both checks.
    ''' </summary>
    Function IsVerschaltungMehrdeutig(verschaltung As clsVerschaltung) As Boolean Implements clsObjekt.IVerschaltbar.IsVerschaltungMehrdeutig
        ' Anzahl Pole zu groß
        Return Param_AnzahlPole * Param_AnzahlGeraete > verschaltung.AnzahlAussenleiter + verschaltung.AnzahlNeutralleiter
    End Function

    ''' <summary>
    ''' Backed by _VerschaltungPrufen, which is declared in the Schutztyp part; the constructor sets
    ''' it to True.
    ''' </summary>
    Public Property VerschaltungPruefen As Boolean Implements clsObjekt.IVerschaltbar.VerschaltungPruefen
        Get
            Return _VerschaltungPrufen
        End Get
        Set(value As Boolean)
            _VerschaltungPrufen = value
        End Set
    End Property
#End Region

#Region "Visualisierungen"

    ''' <summary>
    ''' The number of connection circles comes from the branch wiring (outer conductors plus one),
    ''' not from Param_AnzahlPole, so a branch with 3 outer conductors always shows 4 circles.
    ''' </summary>
    Protected Overrides Sub UpdateVisualVAP(dc As System.Windows.Media.DrawingContext)

        ' Anzahl Pole bestimmen
        Dim AnzahlPole As Integer = 1 + Zweig.Verschaltung.AnzahlAussenleiter

        ' Halbrahmen mit Anschlusspunkten
        DrawHalbrahmenVAP(dc, 0, 0)

        ' Verteilerfeld zeichnen
        dc.DrawRectangle(Brushes.White, VAPPen, New Rect(0, 0.3 * VAPHoehe, VAPBreite, 0.4 * VAPHoehe))

        ' Kippschalter zeichnen
        Dim x As Double = VAPBreite / 2.0
        ' The switch symbol is anchored at 60 % of the height, inside the field band from 30 % to
        ' 70 %. Its frame extends from 33 units above that point to 3 units below it.
        Dim y As Double = 0.6 * VAPHoehe
        dc.DrawRectangle(Nothing, VAPPen, New Rect(x - 10, y - 33, 20, 36))
        dc.DrawLine(VAPPen, New Point(x, y), New Point(x, y - 10))
        dc.DrawLine(VAPPen, New Point(x, y - 10), New Point(x - 6, y - 20))
        dc.DrawLine(VAPPen, New Point(x, y - 20), New Point(x, y - 30))
        dc.DrawLine(VAPPen, New Point(x - 2, y - 18), New Point(x + 2, y - 22))
        dc.DrawLine(VAPPen, New Point(x - 2, y - 22), New Point(x + 2, y - 18))

        ' Anschlusskreise zeichnen
        DrawAnschlusskreise(dc, AnzahlPole)

        ' Titel darunter zeichnen
        dc.DrawTextCentered(PrintTitel, New Point(0, 0.7 * VAPHoehe), VAPBreite, FontWeights.Bold)

        ' BMK zeichnen
        DrawBMK(dc, 0.7 * VAPHoehe + 17)

    End Sub


    ' ---------------------------------------------------
    ' SLP
    ' ---------------------------------------------------
    Public Overrides ReadOnly Property SLPHasVisual As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property SLPHatFehler As Boolean
        Get
            ' Marks the SLP symbol as faulty for either connection problem; these are the same
            ' checks whose messages UpdateVisualSLP draws.
            Return HatVerschaltungsfehler(Zweig.Verschaltung) OrElse IsVerschaltungMehrdeutig(Zweig.Verschaltung)
        End Get
    End Property

    Protected Overrides Sub UpdateVisualSLP(dc As System.Windows.Media.DrawingContext, info As SLPUpdateInfo)
        ' When the element is connected from above, the conductor drawing is mirrored. The
        ' transform is popped before the dotted link and the texts are drawn, so those stay
        ' unmirrored.
        Dim AngeNach As Boolean = SLPIsObenAngeschlossen
        Dim IstNSchutz As Boolean = isNeutralleiterSchutz()

        ' First and last switched conductor index. -1 marks that none has been seen yet, and
        ' LeitpfadBis ends up holding the last one because the loop overwrites it each time.
        Dim LeitpfadVon As Integer = -1
        Dim LeitpfadBis As Integer = 0

        If AngeNach Then pushSpiegeltransform(dc)
        ' Each non-PE conductor sits at x = Index × 20. Outer conductors always get the contact
        ' symbol. Other conductors are drawn as a plain through-line unless isNeutralleiterSchutz
        ' reports that a spare pole switches the neutral.
        For Each item In Zweig.Verschaltung.GetLeiterInfo
            If Not item.IsPE Then
                Dim x As Double = item.Index * 20

                ' Linie zeichnen
                If Not item.IsL AndAlso Not IstNSchutz Then
                    ' bei Durchgang die Linien einfach durchziehen
                    dc.DrawLine(x, 0, x, 100, SLPLinePen)
                Else
                    ' merken, welcher Pol geschirmt ist
                    LeitpfadBis = item.Index
                    If LeitpfadVon = -1 Then
                        LeitpfadVon = item.Index
                    End If

                    ' The contact is drawn as a gap from y 35 to 65, bridged by a diagonal blade
                    ' starting at x-15, with a small cross at y 35.
                    dc.DrawLine(x, 0, x, 35, SLPLinePen)
                    dc.DrawLine(x - 15, 35, x, 65, SLPLinePen)
                    dc.DrawLine(x, 65, x, 100, SLPLinePen)
                    dc.DrawLine(x - 4, 31, x + 4, 39, SLPLinePenLight)
                    dc.DrawLine(x - 4, 39, x + 4, 31, SLPLinePenLight)
                End If
            End If
        Next
        If AngeNach Then popSpiegeltransform(dc)

        ' gesteckter Anschluss?
        If LeitpfadVon <> LeitpfadBis Then
            ' When more than one pole is switched, a dotted line at y 50 joins the blades, which
            ' cross that height at x - 7.5; the line is shortened by 2 at each end. For example,
            ' indexes 1 and 3 give a line from 14.5 to 50.5.
            dc.DrawLine((LeitpfadVon * 20) - 7.5 + 2, 50, (LeitpfadBis * 20) - 7.5 - 2, 50, clsDef.SLPTheme.PenDot)
        End If

        ' Text hinzufügen
        dc.DrawTextEx(PrintTitel, New Point(110, 50), 85, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement)
        If Not String.IsNullOrWhiteSpace(BMK) Then
            ' The text is cut to 50 characters.
            dc.DrawTextEx(Microsoft.VisualBasic.Left(BMK, 50), New Point(110, 20), 85, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement)
        End If

        ' Text bei Fehler ersetzen
        If HatVerschaltungsfehler(Zweig.Verschaltung) Then
            ' A pole shortage is reported in preference to ambiguity, in the same order as
            ' SLPHatFehler.
            dc.DrawTextEx("Ungültige Polzahl", New Point(110, 80), 150, FontWeights.Bold, Brushes.Red, clsDef.SLPTheme.FontSizeElement)
        ElseIf IsVerschaltungMehrdeutig(Zweig.Verschaltung) Then
            dc.DrawTextEx("Anschluss mehrdeutig", New Point(110, 80), 150, FontWeights.Bold, Brushes.Red, clsDef.SLPTheme.FontSizeElement)
        End If

    End Sub

    ''' <summary>
    ''' True only when the branch has a neutral and there are more poles than outer conductors, so
    ''' the extra pole counts as switching the neutral; for example, 4 poles on L1-L3+N.
    ''' </summary>
    Private Function isNeutralleiterSchutz() As Boolean
        If Not (Zweig.Verschaltung.AnzahlNeutralleiter <> 0) Then Return False
        Return Param_AnzahlPole * Param_AnzahlGeraete > Zweig.Verschaltung.AnzahlAussenleiter
    End Function

#End Region

End Class
