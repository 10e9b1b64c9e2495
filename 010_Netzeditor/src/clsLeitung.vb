' Holds the data of a line object in the network editor. Its settings are kept as strings in the
' inherited Param dictionary, which the constructor seeds, and the typed Param_* properties
' convert them with Val on read and Str on write. The default indexer answers a name from Param
' when it is present there and otherwise forwards the read or write to the Verschaltung of the
' owning Zweig. Display members (Bezeichnung, Querschnitt, SymbolText, GetInfo, UpdateVisualSLP)
' build their texts from these values, and an identifier containing ".." is split into a name and
' a paired cross-section. R and X are stored for one line and divided by Anzahl when lines run in
' parallel.
Imports System.Windows
Imports System.Windows.Media
Imports SyviNor
Imports Kabel
Imports InstromKernel
Imports WPFControls

Public Class clsLeitung
    Inherits clsObjekt
    Implements clsObjekt.ILoadSave

    ''' <summary>
    ''' The cParam_ names are the keys of the Param dictionary. A name seeded in New belongs to this
    ''' class, and any other name goes to the Verschaltung. The Anzahl and Querschnitt keys are also
    ''' used as labels passed to Translate in GetInfo.
    ''' </summary>
    Private Const cParam_BauartID As String = "BauartID"
    Private Const cParam_Querschnitt As String = "Querschnitt"
    Private Const cParam_Laenge As String = "Laenge"
    Private Const cParam_R As String = "R"
    Private Const cParam_X As String = "X"
    Private Const cParam_RefVAID As String = "RefVAID"
    Private Const cParam_TempUmgID As String = "TempUmgID"
    Private Const cParam_AnordnungID As String = "AnordnungID"
    Private Const cParam_AnzahlStromkreise As String = "AnzahlStromkreise"
    Private Const cParam_Anzahl As String = "Anzahl"
    Private Const cParam_Strom_zul As String = "Strom_zul"

    Public Overrides ReadOnly Property SLPHasVisual As Boolean
        Get
            Return True
        End Get
    End Property

    Public Const cDefault_RefVAID As String = "B2"
    Public Const cDefault_BauartID As String = "NYM-J 5x"


    Public Shared Property Default_BauartID As String = cDefault_BauartID

    ''' <summary>
    ''' Every key is seeded here so that Param.ContainsKey in the indexer treats it as an own
    ''' parameter. Values are strings that are read back through Val, so "2.5" must use a point.
    ''' Strom_zul starts at -1, which GetInfo treats as no rating.
    ''' </summary>
    Public Sub New(Netz As clsNetz)
        MyBase.New(Netz, clsDef.enmClassID.Leitung)
        Param(cParam_BauartID) = ""
        Param(cParam_Querschnitt) = "2.5"
        Param(cParam_Laenge) = "0"
        Param(cParam_R) = "0"
        Param(cParam_X) = "0"
        Param(cParam_RefVAID) = ""
        Param(cParam_TempUmgID) = "30"
        Param(cParam_AnordnungID) = "1"
        Param(cParam_AnzahlStromkreise) = "1"
        Param(cParam_Anzahl) = "1"
        Param(cParam_Strom_zul) = "-1"
    End Sub

    ''' <summary>
    ''' Takes the conductor count from the reference table for the current Bauart. An unknown or
    ''' empty Bauart yields 1.
    ''' </summary>
    Public ReadOnly Property Kabel_LeiterAnzahl As Integer
        Get
            Dim B As Kabel.LeitungsBauart
            B = KabelReferenz.Leitungsbauart(Param_BauartID)
            If B Is Nothing Then
                Return 1
            Else
                Return B.Leiterzahl
            End If

        End Get
    End Property

    ''' <summary>
    ''' Gives the reference table text for the Bauart, or "" when the table has no entry for it.
    ''' </summary>
    Public ReadOnly Property Kabel_BauartText As String
        Get
            Dim B As Kabel.LeitungsBauart
            B = KabelReferenz.Leitungsbauart(Param_BauartID)
            If B Is Nothing Then
                Return ""
            Else
                Return B.Bezeichnung
            End If

        End Get
    End Property

    ''' <summary>
    ''' Leitungsbezeichnung aus Param_BauartID, wenn Quenschnittsgruppe angegeben wird, wird dieser abgetrennt
    ''' </summary>
    Public ReadOnly Property Bezeichnung As String
        Get
            ' InStr is 1-based and returns 0 when ".." is absent. For "Typ..50" it returns 4, and
            ' Mid keeps the first 3 characters, "Typ".
            Dim i As Integer
            i = InStr(Param_BauartID, "..")
            If i > 0 Then
                Return Mid(Param_BauartID, 1, i - 1)
            Else
                Return Param_BauartID
            End If
        End Get
    End Property


    Public Overrides ReadOnly Property TypBezeichnungImAnlagenplan As String
        Get
            ' Leaves the plan label empty when the length is zero or negative.
            If Param_Laenge > 0 Then
                Return Bezeichnung
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Anzeigeformat für Querschnitt. Bei Angabe einer Querschnittsgruppe wird der Querschnitt als Doppelangabe angezeigt.
    ''' </summary>    
    Public ReadOnly Property Querschnitt As String
        Get
            ' The value is rounded to one decimal before matching, so 95.04 still gives "95/50". A
            ' size without an entry, such as 16, shows the same formatted number on both sides of
            ' the slash. Each branch assigns to the property name, which is returned at End Get.
            If InStr(Param_BauartID, "..") > 0 Then
                'Bei Leitungsbauart sind immer nur Einzelleitungen in den Tabellen angeführt, daher Daten als Doppelleitung umrechnen
                Select Case Math.Round(Param_Querschnitt, 1)
                    Case 400.0 : Querschnitt = "400/185"
                    Case 300.0 : Querschnitt = "300/150"
                    Case 240.0 : Querschnitt = "240/120"
                    Case 185.0 : Querschnitt = "185/95"
                    Case 150.0 : Querschnitt = "150/70"
                    Case 120.0 : Querschnitt = "120/70"
                    Case 95.0 : Querschnitt = "95/50"
                    Case 70.0 : Querschnitt = "70/35"
                    Case 50.0 : Querschnitt = "50/25"
                    Case 35.0 : Querschnitt = "35/16"
                    Case 25.0 : Querschnitt = "25/16"
                    Case Else : Querschnitt = clsTools.FormatSignifikant(Param_Querschnitt, 5, 1.0E-20) & "/" & clsTools.FormatSignifikant(Param_Querschnitt, 5, 1.0E-20)
                End Select

            Else
                'Einzelleitung und Leiter
                Return clsTools.FormatSignifikant(Param_Querschnitt, 5, 1.0E-20)
            End If
        End Get
    End Property


    ''' <summary>
    ''' Mengenangaben für eine Leitung zur Auflistung in der Stückliste als kleinste Mengeneinheit ohne Includes
    ''' </summary>
    Public ReadOnly Property DatenStueckliste_min_Menge As String
        Get
            ' Returns nothing for zero length. Unlike DatenStueckliste, this text uses the raw
            ' numeric Param_Querschnitt and the reference text Kabel_BauartText.
            If Param_Laenge = 0 Then
                Return ""
            Else
                Return clsTools.FormatEinheit(Param_Laenge, "m", "", " ", "m", 5, 1.0E-20, 1) & ", " & Kabel_BauartText & " " & Param_Querschnitt & " mm²"
            End If
        End Get
    End Property
    Public ReadOnly Property DatenStueckliste As String
        Get
            If Param_Laenge = 0 Then
                Return ""
            Else
                Return Bezeichnung & Querschnitt & " mm²"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gives the total length for the parts list, for example 12.5 m with Anzahl 2 gives 25.
    ''' </summary>
    Public ReadOnly Property MengeStueckliste As Double
        Get
            Return Param_Laenge * Param_Anzahl
        End Get
    End Property

    Private ReadOnly Property Verschaltung As clsVerschaltung
        Get
            ' Without a Zweig there is no Verschaltung, so the indexer reads unknown names as ""
            ' and drops writes to them.
            If Zweig IsNot Nothing Then
                Return Zweig.Verschaltung
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Zugriff auf Projektdaten des Netzobjektes
    ''' </summary>
    Default Public Overrides Property Parameter(Name As String) As String
        Get
            Dim sRetVal As String = Nothing
            ' An own key always wins; only names missing from Param reach the Verschaltung.
            If Param.TryGetValue(Name, sRetVal) Then
                Return sRetVal
            Else
                'Parameter ist kein Element der Klasse Leitung, delegiere die Anfrage an die Verschaltung weiter
                Dim v As clsVerschaltung
                v = Verschaltung
                If v IsNot Nothing Then
                    Return v.Parameter(Name)
                End If
                Return ""
            End If
        End Get
        Set(value As String)
            If Param.ContainsKey(Name) Then
                'Parameter ist ein Element der Klasse Leitung, setze den Wert direkt in die Param Auflistung
                Select Case Name
                    ' In each guarded case an equal value returns at once, so RefreshStatus and
                    ' the SymbolVisual reset run only on a real change. The comparison is textual,
                    ' so "0" and " 0" count as different.
                    Case cParam_BauartID
                        'Bauart geändert -> Daten auffrischen
                        If Param(cParam_BauartID) = value Then Exit Property
                        Param(cParam_BauartID) = value
                        RefreshStatus()
                    Case cParam_Laenge
                        If Param(cParam_Laenge) = value Then Exit Property
                        Param(cParam_Laenge) = value
                        ' Length, cross-section and count all feed SymbolText, so SymbolVisual is
                        ' cleared when any of them changes.
                        SymbolVisual = Nothing
                    Case cParam_Querschnitt
                        If Param(cParam_Querschnitt) = value Then Exit Property
                        Param(cParam_Querschnitt) = value
                        SymbolVisual = Nothing
                    Case cParam_Anzahl
                        If Param(cParam_Anzahl) = value Then Exit Property
                        Param(cParam_Anzahl) = value
                        SymbolVisual = Nothing
                    ' Other own keys are stored without comparison and without side effects.
                    Case Else
                        Param(Name) = value
                End Select
            Else
                'Parameter ist kein Element der Klasse Leitung, delegiere die Anfrage an die Verschaltung weiter
                Dim v As clsVerschaltung
                v = Verschaltung
                If v IsNot Nothing Then
                    v.Parameter(Name) = value
                End If
            End If
        End Set
    End Property

    Public Overrides Property Param_Name As String
        Get
            ' A blank or whitespace-only name falls back to the translated word "Leitung".
            If Trim(MyBase.Param_Name) = "" Then
                Return Anwendung.Translate("Leitung")
            Else
                Return MyBase.Param_Name
            End If
        End Get
        Set(value As String)
            MyBase.Param_Name = value
        End Set
    End Property

    Public Overrides Property Param_Name2 As String
        Get
            Return ""
        End Get
        Set(value As String)
            MyBase.Param_Name = value
        End Set
    End Property

    Public Overrides ReadOnly Property IstDefiniert As Boolean
        Get
            ' The line counts as defined as soon as a Bauart is set, whatever the length.
            Return Not String.IsNullOrEmpty(Param_BauartID)
        End Get
    End Property

    Public Property Param_BauartID As String
        Get
            Return Parameter(cParam_BauartID)
        End Get
        Set(ByVal value As String)
            If Parameter(cParam_BauartID) <> value Then
                Parameter(cParam_BauartID) = value
                RefreshStatus()
            End If
        End Set
    End Property

    Public Property Param_Querschnitt As Double
        Get
            ' Val reads the leading number, skips leading blanks and returns 0 for text that is
            ' not numeric.
            Return Val(Parameter(cParam_Querschnitt))
        End Get
        Set(ByVal value As Double)
            ' Str always writes a point as decimal separator, and Val reads it back the same way,
            ' so the stored text does not depend on the culture.
            Parameter(cParam_Querschnitt) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Laenge As Double
        Get
            Return Val(Parameter(cParam_Laenge))
        End Get
        Set(ByVal value As Double)
            Parameter(cParam_Laenge) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property

    Public ReadOnly Property Param_R As Double
        Get
            ' For parallel lines the per-line value is divided by Anzahl, so 0.2 Ω with Anzahl 2
            ' gives 0.1 Ω. An Anzahl of 0 or below returns the per-line value, which also avoids a
            ' division by zero.
            If Param_Anzahl > 1 Then
                Return Param_R_eine_Leitung / Param_Anzahl
            Else
                Return Param_R_eine_Leitung
            End If
        End Get
    End Property
    Public Property Param_R_eine_Leitung As Double
        Get
            Return Val(Parameter(cParam_R))
        End Get
        Set(ByVal value As Double)
            Parameter(cParam_R) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property


    ''' <summary>
    ''' Scaled by Anzahl in the same way as Param_R.
    ''' </summary>
    Public ReadOnly Property Param_X As Double
        Get
            If Param_Anzahl > 1 Then
                Return Param_X_eine_Leitung / Param_Anzahl
            Else
                Return Param_X_eine_Leitung
            End If
        End Get
    End Property
    Public Property Param_X_eine_Leitung As Double
        Get
            Return Val(Parameter(cParam_X))
        End Get
        Set(ByVal value As Double)
            Parameter(cParam_X) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_RefVAID As String
        Get
            ' The mapping happens only on read and depends on the VDE_298 setting. With ed16,
            ' "D_2003" and "Dx1,17" read as "D"; otherwise "D" reads as "D_2003". The setter
            ' stores its value unchanged.
            If Netz.Anlage.VDE_298 = Kabel.enmVDE_298.ed16 Then
                If Parameter(cParam_RefVAID) = "D_2003" OrElse Parameter(cParam_RefVAID) = "Dx1,17" Then Return "D"
            Else
                If Parameter(cParam_RefVAID) = "D" Then Return "D_2003"
            End If

            Return Parameter(cParam_RefVAID)
        End Get
        Set(ByVal value As String)
            Parameter(cParam_RefVAID) = value
        End Set
    End Property

    Public Property Param_TempUmgID As Integer
        Get
            ' CInt rounds the Val result to the nearest integer, with halves going to the even
            ' number, so "2.5" gives 2.
            Return CInt(Val(Parameter(cParam_TempUmgID)))
        End Get
        Set(ByVal value As Integer)
            Parameter(cParam_TempUmgID) = Str(value)
        End Set
    End Property

    Public Property Param_AnordnungID As Integer
        Get
            Return CInt(Val(Parameter(cParam_AnordnungID)))
        End Get
        Set(ByVal value As Integer)
            Parameter(cParam_AnordnungID) = Str(value)
        End Set
    End Property

    Public Property Param_AnzahlStromkreise As Integer
        Get
            Return CInt(Val(Parameter(cParam_AnzahlStromkreise)))
        End Get
        Set(ByVal value As Integer)
            Parameter(cParam_AnzahlStromkreise) = Str(value)
        End Set
    End Property

    Public Property Param_Anzahl As Integer
        Get
            Return CInt(Val(Parameter(cParam_Anzahl)))
        End Get
        Set(ByVal value As Integer)
            Parameter(cParam_Anzahl) = Str(value)
        End Set
    End Property

    Public Property Param_Strom_zul As Double
        Get
            Return Val(Parameter(cParam_Strom_zul))
        End Get
        Set(ByVal value As Double)
            ' NaN is stored as the sentinel -1, which GetInfo shows as an empty rating.
            If Double.IsNaN(value) Then
                Parameter(cParam_Strom_zul) = "-1"
            Else
                Parameter(cParam_Strom_zul) = Str(clsTools.ZahlSignifikant(value, 5))
            End If
        End Set
    End Property

    Function Save(ByVal DB As clsDatabase) As Boolean Implements ILoadSave.Save
        Return clsProjektDB.Save(DB, Me)
    End Function

    Function Load(ByVal DB As clsDatabase) As Boolean Implements ILoadSave.Load
        Return clsProjektDB.Load(DB, Me)
    End Function


    Protected Overrides ReadOnly Property SymbolText As String
        Get
            ' Builds two lines joined by vbCrLf. The non-breaking space keeps the number and "mm²"
            ' together, and "(xN)" is appended for parallel lines.
            If Param_Laenge > 0 Then
                Dim T1 As String
                T1 = Querschnitt & ChrW(&HA0) & "mm²" & vbCrLf & clsTools.FormatEinheit(Param_Laenge, "m", "", " ", "m", 5, 1.0E-20, 1)
                If Param_Anzahl > 1 Then T1 = T1 & " (x" & CStr(Param_Anzahl) & ")"
                Return T1
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Projektinfo für das Objekt ablegen
    ''' </summary>
    Public Overrides Function GetInfo(Position As Short, ByRef ProjektInfo As clsDef.stcInfoZeile()) As Boolean
        Try
            ' The base class fills the rows first; this method then overwrites rows 2 to 5 and 8
            ' to 11.
            MyBase.GetInfo(Position, ProjektInfo)


            ' The local Querschnitt hides the property, which is why the property is reached below
            ' through Me.Querschnitt.
            Dim Bauart, Refvaid, Strom_zul, sR, sX, Querschnitt, Laenge, Anzahl As String
            ' A missing Bauart or a zero length blanks every value, so the rows stay empty but are
            ' still written.
            If Param_BauartID = "" Or Param_Laenge = 0 Then
                Bauart = ""
                Refvaid = ""
                Strom_zul = ""
                sR = ""
                sX = ""
                Querschnitt = ""
                Laenge = ""
                Anzahl = ""
            Else
                Bauart = Bezeichnung
                If Param_RefVAID = "" Then
                    Refvaid = ""
                Else
                    ' For RefVAID "B2", 1 circuit and 30 this gives "B2 / 1 / 30 °C".
                    Refvaid = Param_RefVAID & " / " & CStr(Param_AnzahlStromkreise) & " / " & CStr(Param_TempUmgID) & " °C"
                End If
                If Param_Strom_zul = -1 Then
                    Strom_zul = ""
                Else
                    Strom_zul = clsTools.FormatEinheit(Param_Strom_zul, "A", "", " ", "", 3, 1.0E-20, 1)
                End If

                sR = clsTools.FormatEinheit(Param_R, "Ω", "", " ", "", 3, 1.0E-20, 1)
                sX = clsTools.FormatEinheit(Param_X, "Ω", "", " ", "", 3, 1.0E-20, 1)
                Querschnitt = Me.Querschnitt & " mm²"
                Laenge = Format(Param_Laenge, "0.0") & " m"
                Anzahl = CStr(Param_Anzahl)
            End If


            SetInfoZeile(ProjektInfo(2), Anwendung.Translate("Bauart"), Bauart)
            SetInfoZeile(ProjektInfo(3), Anwendung.Translate(cParam_Anzahl), Anzahl)
            SetInfoZeile(ProjektInfo(4), Anwendung.Translate(cParam_Querschnitt), Querschnitt)
            SetInfoZeile(ProjektInfo(5), Anwendung.Translate("Länge"), Laenge)

            SetInfoZeile(ProjektInfo(8), "R", sR)
            SetInfoZeile(ProjektInfo(9), "X", sX)

            ' Row 10 is filled only in Pruefung mode, and in red when FehlerStatus has the
            ' Fehler_UeberstromLeitung flag set.
            If Netz.ButtonStatus = clsDef.enmButtonStatus.Pruefung Then
                If (FehlerStatus And clsDef.FlagFehlerStatus.Fehler_UeberstromLeitung) <> 0 Then
                    SetInfoZeile(ProjektInfo(10), Anwendung.Translate("Strombelastbarkeit"), Strom_zul, Colors.Red)
                Else
                    SetInfoZeile(ProjektInfo(10), Anwendung.Translate("Strombelastbarkeit"), Strom_zul)
                End If
            End If
            SetInfoZeile(ProjektInfo(11), Anwendung.Translate("Ref.-Verlegeart"), Refvaid)

            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try

    End Function


    Protected Overrides Sub UpdateVisualSLP(dc As DrawingContext, info As SLPUpdateInfo)
        Dim y As Double

        'Linien zeichnen
        For Each Leiter As clsVerschaltung.LeiterInfo In Zweig.Verschaltung.GetLeiterInfo()
            If Not Leiter.IsPE Then
                Dim X As Double = Leiter.Index * 20
                dc.DrawLine(X, 0, X, 100, clsDef.SLPTheme.Pen)
            End If
        Next


        ' Texts are stacked at X=110 from y=5 in steps of 20. The count row appears only for
        ' Anzahl above 1, so the Bauart sits at y=45 for a single line and at y=65 otherwise.
        y = 5
        Dim T As String

        'Länge
        T = clsTools.FormatEinheit(Param_Laenge, "m", "", " ", "m", 5, 1.0E-20, 1)
        dc.DrawTextEx(T, New Point(110, y), 100, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        y += 20

        'Querschnitt
        T = Querschnitt & ChrW(&HA0) & "mm²"
        dc.DrawTextEx(T, New Point(110, y), 100, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        y += 20

        'Anzahl
        If Param_Anzahl > 1 Then
            dc.DrawTextEx(CStr(Param_Anzahl) & " x", New Point(110, y), 100, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
            y += 20
        End If

        'Bauart
        dc.DrawTextEx(Bezeichnung, New Point(110, y), 100, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)

    End Sub

End Class
