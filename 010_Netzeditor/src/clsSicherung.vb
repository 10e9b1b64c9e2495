' Models one protective device in a distribution board (fuse bases, circuit breakers,
' residual-current devices and combined breakers), with the variant chosen by ClassID. All
' settings live as strings in the inherited Param dictionary. Typed Param_* properties convert
' them and route every write through the default Parameter property, which decides whether the
' cached symbol must be rebuilt and the status refreshed. Naming, pole limits, mounting width
' (PLE), trip times from catalogue characteristic curves, wiring checks and the two drawings (VAP
' front view, SLP single-line plan) all branch on ClassID. The constructor must seed every key
' first, because the Parameter setter silently drops writes to keys that do not exist yet.
Imports System.Windows
Imports System.Windows.Media
Imports SyviNor
Imports InstromKernel
Imports WPFControls

Public Class clsSicherung
    Inherits VerteilerObjekt
    Implements clsObjekt.ILoadSave
    Implements clsDef.ISchutzorgan
    Implements clsObjekt.IVerschaltbar

#Region "Param"

    ''' <summary>
    ''' Keys into Param. The Bauform and Typ keys also serve as translation keys for the row
    ''' captions in GetInfo, so renaming them changes the displayed labels too.
    ''' </summary>
    Private Const cParam_Bauform As String = "Bauform"
    Private Const cParam_Charakteristik As String = "Charakteristik"
    Private Const cParam_Typ As String = "Typ"
    Private Const cParam_SicherungID As String = "SicherungID"
    Private Const cParam_Nennstrom As String = "Nennstrom"
    Private Const cParam_Schaltvermoegen As String = "Schaltvermoegen"
    Private Const cParam_Plombiert As String = "Plombiert"
    ' FI
    Private Const cParam_Charakteristik2 As String = "Charakteristik2"
    Private Const cParam_SicherungID2 As String = "SicherungID2"
    Private Const cParam_Nennstrom2 As String = "Nennstrom2"
    Private Const cParam_Baustromverteilerelement As String = "Baustromverteilerelement"

#End Region
    Private _FillColor As Color = Colors.White

    ''' <summary>
    ''' Substitute trip times in seconds that Abschaltzeit_min and Abschaltzeit_max return when the
    ''' curve reports the current as Oberhalb (0.001) or Unterhalb (3600) instead of a time taken
    ''' from the curve.
    ''' </summary>
    Private Const cAuschaltzeit_min As Double = 0.001
    Private Const cAuschaltzeit_max As Double = 3600

    ''' <summary>
    ''' Backing field for VerschaltungPruefen. The constructor sets it to True, and nothing else in
    ''' this class changes it.
    ''' </summary>
    Private _VerschaltungPrufen As Boolean

    ''' <summary>
    ''' Every key is seeded here because the Case Else branch of the Parameter setter only writes
    ''' keys that already exist. Without these lines, Typ, Schaltvermoegen, Charakteristik2,
    ''' SicherungID2 and Baustromverteilerelement could never be set later.
    ''' </summary>
    Public Sub New(ByVal Netz As clsNetz, ByVal ClassID As clsDef.enmClassID)
        MyBase.New(Netz, ClassID)
        VerschaltungPruefen = True
        Param.Item(cParam_Bauform) = ""
        Param.Item(cParam_Charakteristik) = ""
        Param.Item(cParam_Typ) = ""
        ' -1 marks "no catalogue device chosen". GetInfo blanks its rows for exactly this value,
        ' and IstDefiniert rejects any ID that is not above 0.
        Param.Item(cParam_SicherungID) = "-1" ' Sicherung_ID
        Param(cParam_Nennstrom) = "0"
        Param(cParam_Schaltvermoegen) = "0"
        Param(cParam_Plombiert) = "False"

        Param.Item(cParam_Charakteristik2) = ""
        Param(cParam_SicherungID2) = "0"
        Param(cParam_Nennstrom2) = "0"
        Param(cParam_Baustromverteilerelement) = "False"
        ' Rahmendefinition
        Dim rahmen As Boolean = False
        Select Case ClassID
            Case clsDef.enmClassID.Sicherung_F
                rahmen = True
            Case clsDef.enmClassID.Sicherung_FLT
                rahmen = True
            Case clsDef.enmClassID.Sicherung_HAK
                rahmen = False
                Me.VAPHoehe = 100
                Me.VAPBreite = 200
            Case clsDef.enmClassID.Sicherung_LS
                rahmen = True
            Case clsDef.enmClassID.Sicherung_FI
                Param.Item(cParam_Typ) = "A"
                rahmen = True
            Case clsDef.enmClassID.Sicherung_SHLS
                rahmen = True
            Case clsDef.enmClassID.Sicherung_LSFI
                rahmen = True
                Param.Item(cParam_Typ) = "A"
            Case Else
                rahmen = False
                VAPHoehe = 100
                VAPBreite = 100
        End Select
        SetReiheneinbaumodul(rahmen)

        ' This must run after the parameters are seeded, because PLEDefault reads Bauform and
        ' Nennstrom. For example, a new Sicherung_F with one pole has empty Bauform and Nennstrom
        ' 0, so no prefix branch matches and PLE is 2 * 1 = 2.
        PLE = PLEDefault(Me.Param_AnzahlPole)
    End Sub

    ''' <summary>
    ''' Only LS, LSFI and FI receive presets. Other classes keep their constructor defaults. Each
    ''' assignment goes through Parameter, so changed key values reset SymbolVisual and call
    ''' RefreshStatus. For FI the two currents are stored the other way round from LSFI (Nennstrom
    ''' 0.03, Nennstrom2 13). The Nennstrom, Fehlerstrom and GetBezeichnung members allow for this
    ''' swap.
    ''' </summary>
    Public Sub SetDefaultParameter()
        If Me.ClassID = clsDef.enmClassID.Sicherung_LS Then
            Me.Param_Bauform = "LS"
            Me.Param_Charakteristik = "B"
            Me.Param_SicherungID = 35
            Me.Param_Nennstrom = 16
            Me.Param_Schaltvermoegen = 6000
            Me.Param_Plombiert = False
            Me.Param_Charakteristik2 = ""
            Me.Param_SicherungID2 = 0
            Me.Param_Nennstrom2 = 0
        ElseIf Me.ClassID = clsDef.enmClassID.Sicherung_LSFI Then
            Me.Param_Bauform = "LSFI"
            Me.Param_Charakteristik = "C"
            Me.Param_SicherungID = 35
            Me.Param_Nennstrom = 13
            Me.Param_Schaltvermoegen = 6000
            Me.Param_Plombiert = False

            Me.Param_Charakteristik2 = "FI"
            Me.Param_SicherungID2 = 67
            Me.Param_Nennstrom2 = 0.03
        ElseIf Me.ClassID = clsDef.enmClassID.Sicherung_FI Then
            Me.Param_Bauform = "FI"
            Me.Param_Charakteristik = "FI"
            Me.Param_SicherungID = 35
            Me.Param_Nennstrom = 0.03
            Me.Param_Schaltvermoegen = 6000
            Me.Param_Plombiert = False

            Me.Param_Charakteristik2 = "FI"
            Me.Param_SicherungID2 = 67
            Me.Param_Nennstrom2 = 13
        End If
    End Sub
    ' Definition der Sicherung:
    ' Nennstrom> 0, &  Charakteristik &  (Bauform)

    Public Overrides ReadOnly Property IstDefiniert() As Boolean
        Get
            ' The checks run in order and the first failure returns False. A freshly constructed
            ' object fails here because Nennstrom is 0. LS after SetDefaultParameter passes: 16 >
            ' 0, Charakteristik "B" is non-empty, the Bauform check does not apply, and ID 35 > 0.
            If Me.Param_Nennstrom <= 0 Then
                Return False
            End If
            ' Combined and residual-current devices are only complete when both currents are
            ' positive.
            If Me.ClassID = clsDef.enmClassID.Sicherung_FI OrElse Me.ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                If Me.Param_Nennstrom2 <= 0 Then
                    Return False
                End If
            End If
            If String.IsNullOrEmpty(Me.Param_Charakteristik) OrElse Trim(Me.Param_Charakteristik) = "" Then
                Return False
            End If
            ' Bauform is required for F and FLT only. HAK is defined without it.
            If Me.ClassID = clsDef.enmClassID.Sicherung_F OrElse Me.ClassID = clsDef.enmClassID.Sicherung_FLT Then
                If String.IsNullOrEmpty(Me.Param_Bauform) OrElse Trim(Me.Param_Bauform) = "" Then
                    Return False
                End If
            End If
            ' The final gate is a real catalogue ID. The constructor's -1 and an unparsable string
            ' (Val gives 0) both fail here.
            Return Me.Param_SicherungID > 0
        End Get
    End Property

    ''' <summary>
    ''' Delegates the device identifier lookup to clsETNetz using only ClassID, independent of the
    ''' parameters.
    ''' </summary>
    Public ReadOnly Property GeraeteKennung() As String
        Get
            Return clsETNetz.GetGeraeteKennung(ClassID)
        End Get
    End Property

    ''' <summary>
    ''' Gibt die Art und Bezeichnung des Geräts im Anlagenplan
    ''' ACHTUNG: Typ muss mit der Eigenschaft Bezeichnung verträglich sein 
    ''' (== Default-Werte in ETNetz)
    ''' </summary>
    Public Overrides ReadOnly Property TypBezeichnungImAnlagenplan() As String
        Get
            ' Uses the plan form of the name (true). For F/FLT/HAK it shows Bauform instead of
            ' Charakteristik, and for FI/LSFI it omits the Typ suffix.
            Return Me.GetBezeichnung(True)
        End Get
    End Property


    ''' <summary>
    ''' Gibt die Bezeichnung des Geräts
    ''' Wie diese derzeit in der Stückliste unter Bezeichnung des Geräts angezeigt wird, und wie diese in Packliste abgedruckt wird.
    ''' </summary>
    Public ReadOnly Property Bezeichnung() As String Implements clsDef.ISchutzorgan.Bezeichnung
        Get
            ' Uses the parts-list form (false). It is the same text as the plan form except for
            ' F/FLT/HAK (Charakteristik instead of Bauform) and FI/LSFI (adds " (Typ=...)").
            Return Me.GetBezeichnung(False)
        End Get
    End Property

    Public ReadOnly Property PrintTitel() As String
        Get
            ' Same text as TypBezeichnungImAnlagenplan. It is printed under the VAP symbol and as
            ' the SLP title.
            Return Me.GetBezeichnung(True)
        End Get
    End Property

    ''' <summary>Gibt die bei ETNetz gebräuchliche Bezeichnung zurück: Bauform, Charakteristik, Nennstrom</summary>
    Private Function GetBezeichnung(ByVal im_Anlagenplan As Boolean) As String
        If Me.IstDefiniert Then
            Select Case ClassID
                ' The plan form shows Bauform and the list form shows Charakteristik, each
                ' followed by the rated current.
                Case clsDef.enmClassID.Sicherung_HAK, clsDef.enmClassID.Sicherung_F, clsDef.enmClassID.Sicherung_FLT
                    If im_Anlagenplan Then
                        Return Me.Param_Bauform & " " & clsTools.FormatEinheit(Me.Param_Nennstrom, "A", "", " ", "", 5, 1.0E-20, 1)
                    Else
                        Return Me.Param_Charakteristik & " " & clsTools.FormatEinheit(Me.Param_Nennstrom, "A", "", " ", "", 5, 1.0E-20, 1)
                    End If
                Case clsDef.enmClassID.Sicherung_LS, clsDef.enmClassID.Sicherung_SHLS
                    Return Me.Param_Charakteristik & " " & clsTools.FormatEinheit(Me.Param_Nennstrom, "A", "", " ", "", 5, 1.0E-20, 1)
                ' FI prints Nennstrom2 first, then Nennstrom. With the presets that gives 13 A
                ' before 0.03 A, the same rated/residual order LSFI gets from Nennstrom /
                ' Nennstrom2.
                Case clsDef.enmClassID.Sicherung_FI
                    If im_Anlagenplan Then
                        Return clsTools.FormatEinheit(Me.Param_Nennstrom2, "A", "", " ", "", 5, 1.0E-20, 1) & " / " & clsTools.FormatEinheit(Me.Param_Nennstrom, "A", "", " ", "", 5, 1.0E-20, 1)
                    Else
                        Return clsTools.FormatEinheit(Me.Param_Nennstrom2, "A", "", " ", "", 5, 1.0E-20, 1) & " / " & clsTools.FormatEinheit(Me.Param_Nennstrom, "A", "", " ", "", 5, 1.0E-20, 1) & " (Typ=" & Me.Param_Typ & ")"
                    End If
                ' With the LSFI presets the list form reads Charakteristik "C", the formatted 13,
                ' " / ", the formatted 0.03 and " (Typ=A)".
                Case clsDef.enmClassID.Sicherung_LSFI
                    If im_Anlagenplan Then
                        Return Me.Param_Charakteristik & " " & clsTools.FormatEinheit(Me.Param_Nennstrom, "A", "", " ", "", 5, 1.0E-20, 1) & " / " & clsTools.FormatEinheit(Me.Param_Nennstrom2, "A", "", " ", "", 5, 1.0E-20, 1)
                    Else
                        Return Me.Param_Charakteristik & " " & clsTools.FormatEinheit(Me.Param_Nennstrom, "A", "", " ", "", 5, 1.0E-20, 1) & " / " & clsTools.FormatEinheit(Me.Param_Nennstrom2, "A", "", " ", "", 5, 1.0E-20, 1) & " (Typ=" & Me.Param_Typ & ")"
                    End If
                ' Reached only for a defined object of an unlisted class.
                Case Else
                    Return "(?)"
            End Select
        Else
            Return ""
        End If
    End Function

    Public Property FillColor() As System.Windows.Media.Color
        Get
            Return _FillColor
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            _FillColor = value
        End Set
    End Property

    ''' <summary>
    ''' Liefert die Bezeichnung für die Stückliste
    ''' </summary>
    Public ReadOnly Property DatenStueckliste() As String
        Get
            ' For the modular classes the name already carries everything needed. For the others
            ' Bauform is prefixed, because Bezeichnung uses Charakteristik for F/FLT/HAK. When
            ' undefined, the result is just Bauform plus a space.
            If ClassID = clsDef.enmClassID.Sicherung_FI _
             OrElse ClassID = clsDef.enmClassID.Sicherung_LS _
             OrElse ClassID = clsDef.enmClassID.Sicherung_LSFI _
             OrElse ClassID = clsDef.enmClassID.Sicherung_SHLS Then
                Return Me.Bezeichnung
            Else
                Return Me.Param_Bauform & " " & Me.Bezeichnung
            End If
        End Get
    End Property

    ''' <summary>
    ''' The parts-list quantity is the device count from the base class, returned as Double.
    ''' </summary>
    Public ReadOnly Property MengeStueckliste() As Double
        Get
            Return Me.Param_AnzahlGeraete
        End Get
    End Property

    ''' <summary>
    ''' Gibt den Nennstrom zurück.
    ''' </summary>
    Public ReadOnly Property Nennstrom() As Double
        Get
            ' FI keeps its rated current in Nennstrom2 (see SetDefaultParameter), so the two
            ' fields are swapped back here. For every other class Nennstrom is the rated current.
            If ClassID = clsDef.enmClassID.Sicherung_FI Then
                Return Me.Param_Nennstrom2
            Else
                Return Me.Param_Nennstrom
            End If
        End Get
    End Property

    ''' <summary>
    ''' Liefert den Fehlerstrom
    ''' </summary>
    Public ReadOnly Property Fehlerstrom() As Double
        Get
            ' The residual current sits in Nennstrom for FI and in Nennstrom2 for LSFI. Classes
            ' without residual-current protection report 0.
            If ClassID = clsDef.enmClassID.Sicherung_FI Then
                Return Me.Param_Nennstrom
            ElseIf ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                Return Me.Param_Nennstrom2
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Every device of this class gets the letter F in its equipment code, whatever its ClassID.
    ''' </summary>
    Public Overrides ReadOnly Property BMKArtKuerzel() As String
        Get
            Return "F"
        End Get
    End Property

    Public Overrides ReadOnly Property CanChangeReiheneinbaumodul() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Primitiver Zugriff auf die Parameter, ohne Werteüberprüfung
    ''' </summary>
    Default Public Overrides Property Parameter(ByVal Name As String) As String
        Get
            Return Param(Name)
        End Get
        Set(ByVal value As String)
            Select Case Name
                Case cParam_Bauform, cParam_Charakteristik, cParam_SicherungID, cParam_Nennstrom, _
                  cParam_Nennstrom2
                    ' The value is written only on an actual change, which skips redundant symbol
                    ' rebuilds and status refreshes.
                    If Param(Name) <> value Then
                        Param(Name) = value
                        SymbolVisual = Nothing
                        RefreshStatus()
                    End If
                Case cParam_Plombiert
                    If Param(cParam_Plombiert) <> value Then
                        Param(cParam_Plombiert) = value
                        SymbolVisual = Nothing
                    End If
                Case Else
                    ' Unknown names are ignored rather than added, so a misspelled key is lost
                    ' without an error.
                    If Param.ContainsKey(Name) Then
                        Param(Name) = value
                    End If
            End Select
        End Set
    End Property

    Public Property Param_Bauform() As String
        Get
            Return Parameter(cParam_Bauform)
        End Get
        Set(ByVal value As String)
            Parameter(cParam_Bauform) = value
        End Set
    End Property

    Public Property Param_Charakteristik() As String
        Get
            Return Parameter(cParam_Charakteristik)
        End Get
        Set(ByVal value As String)
            Parameter(cParam_Charakteristik) = value
        End Set
    End Property

    Public Property Param_Typ() As String
        Get
            Return Parameter(cParam_Typ)
        End Get
        Set(ByVal value As String)
            Parameter(cParam_Typ) = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text. Str writes positive numbers with a leading space, and Val reads it back,
    ''' skipping that space. A non-numeric string yields 0, which IstDefiniert treats as undefined.
    ''' </summary>
    Public Property Param_SicherungID() As Integer
        Get
            Return CInt(Val(Parameter(cParam_SicherungID)))
        End Get
        Set(ByVal value As Integer)
            Parameter(cParam_SicherungID) = Str(value)
        End Set
    End Property

    ''' <summary>
    ''' The value passes through clsTools.ZahlSignifikant with 5 before Str stores it. Str and Val
    ''' both use "." as the decimal separator, so the stored text round-trips regardless of the
    ''' user's locale.
    ''' </summary>
    Public Property Param_Nennstrom() As Double
        Get
            Return Val(Parameter(cParam_Nennstrom))
        End Get
        Set(ByVal value As Double)
            Parameter(cParam_Nennstrom) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property


    Public Property Param_Schaltvermoegen() As Double
        Get
            Return Val(Parameter(cParam_Schaltvermoegen))
        End Get
        Set(ByVal value As Double)
            Parameter(cParam_Schaltvermoegen) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property

    ''' <summary>
    ''' The text holds "True" or "False" as produced by CStr on a Boolean. The constructor seeds
    ''' "False" so CBool has a parsable value from the start.
    ''' </summary>
    Public Property Param_Plombiert() As Boolean
        Get
            Return CBool(Parameter(cParam_Plombiert))
        End Get
        Set(ByVal value As Boolean)
            Parameter(cParam_Plombiert) = CStr(value)
        End Set
    End Property

    '
    ' FI-Schalter
    '

    Public Property Param_Charakteristik2() As String
        Get
            Return Parameter(cParam_Charakteristik2)
        End Get
        Set(ByVal value As String)
            Parameter(cParam_Charakteristik2) = value
        End Set
    End Property

    ''' <summary>
    ''' Catalogue ID of the second curve. It defaults to 0, which every Abschaltzeit2 and
    ''' Ausloesestrom2 method treats as "none" and answers with -1.
    ''' </summary>
    Public Property Param_SicherungID2() As Integer
        Get
            Return CInt(Val(Parameter(cParam_SicherungID2)))
        End Get
        Set(ByVal value As Integer)
            Parameter(cParam_SicherungID2) = Str(value)
        End Set
    End Property

    Public Property Param_Nennstrom2() As Double
        Get
            Return Val(Parameter(cParam_Nennstrom2))
        End Get
        Set(ByVal value As Double)
            Parameter(cParam_Nennstrom2) = Str(clsTools.ZahlSignifikant(value, 5))
        End Set
    End Property

    ''' <summary>
    ''' Falls into the quiet Case Else branch of Parameter, so changing it neither rebuilds the
    ''' symbol nor refreshes status.
    ''' </summary>
    Public Property Param_Baustromverteilerelement() As Boolean
        Get
            Return CBool(Parameter(cParam_Baustromverteilerelement))
        End Get
        Set(ByVal value As Boolean)
            Parameter(cParam_Baustromverteilerelement) = CStr(value)
        End Set
    End Property

    ''' <summary>
    ''' Mounting width per pole, multiplied by the pole count. The prefix tests run in a deliberate
    ''' order: "NH"/"D0" first, then "DIII" before "DII" before plain "D". This is needed because
    ''' "DIII" also starts with "DII" and "D", and "D0" with "D". Example: Bauform "NH..." with 100
    ''' A and 3 poles gives 2.5 * 3 = 7.5. The same device at 63 A gives 1.5 * 3 = 4.5.
    ''' </summary>
    Public Overrides ReadOnly Property PLEDefault(ByVal AnzahlPole As Integer) As Double
        Get
            'Initialisierung des PLE in Abhängigkeit von der Sicherung (Bauform und Polzahl)
            Dim PLE As Double
            Select Case ClassID
                Case clsDef.enmClassID.Sicherung_F, clsDef.enmClassID.Sicherung_FLT, clsDef.enmClassID.Sicherung_HAK
                    ' DII, DIII, D0 und NH                    
                    PLE = 2
                    If Left(Me.Param_Bauform, 2) = "NH" OrElse Left(Me.Param_Bauform, 2) = "D0" Then
                        If Me.Param_Nennstrom > 0 Then
                            If Me.Param_Nennstrom <= 63 Then
                                PLE = 1.5
                            Else
                                PLE = 2.5
                            End If
                        Else
                            PLE = 1.5
                        End If
                    ElseIf Left(Me.Param_Bauform, 4) = "DIII" Then
                        PLE = 3
                    ElseIf Left(Me.Param_Bauform, 3) = "DII" Then
                        PLE = 2.5
                    ElseIf Left(Me.Param_Bauform, 1) = "D" Then
                        ' Plain D-type: up to 25 A gives 2.5 per pole, above that 3. An unknown
                        ' current (0 or less) falls back to 1.5.
                        If Me.Param_Nennstrom > 0 Then
                            If Me.Param_Nennstrom <= 25 Then
                                PLE = 2.5
                            Else
                                PLE = 3
                            End If
                        Else
                            PLE = 1.5
                        End If
                    End If
                    ' A pole count of 0 or less leaves the single-pole value unscaled instead of
                    ' zeroing it.
                    If AnzahlPole > 0 Then
                        PLE *= AnzahlPole
                    End If
                ' Modular devices take one unit per pole, for example 4 for a four-pole FI.
                Case clsDef.enmClassID.Sicherung_FI, clsDef.enmClassID.Sicherung_LS, clsDef.enmClassID.Sicherung_LSFI
                    PLE = 1
                    If AnzahlPole > 0 Then
                        PLE *= AnzahlPole
                    End If
                ' Switched breakers take 1.5 units per pole for 1 to 4 poles. Any other count
                ' falls back to a single pole's 1.5.
                Case clsDef.enmClassID.Sicherung_SHLS
                    Select Case AnzahlPole
                        Case 1
                            PLE = 1.5
                        Case 2
                            PLE = 3
                        Case 3
                            PLE = 4.5
                        Case 4
                            PLE = 6
                        Case Else
                            PLE = 1.5
                    End Select

                ' Unlisted classes use 4.5 per pole with no guard, so 0 poles gives 0.
                Case Else
                    PLE = 3 * 1.5 * AnzahlPole
            End Select
            Return PLE
        End Get
    End Property

    ''' <summary>
    ''' FI and LSFI need at least two poles. UpdateVisualVAP and HatVerschaltungsfehler rely on that
    ''' same minimum.
    ''' </summary>
    Public Overrides ReadOnly Property AnzahlPole_min() As Integer
        Get
            If ClassID = clsDef.enmClassID.Sicherung_FI OrElse ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                Return 2
            Else
                Return 1
            End If

        End Get
    End Property

    Public Overrides ReadOnly Property AnzahlPole_max() As Integer
        Get
            Return 4
        End Get
    End Property

    ''' <summary>
    ''' Single-pole devices may be grouped up to four. Any multi-pole device counts as exactly one
    ''' unit.
    ''' </summary>
    Public Overrides ReadOnly Property AnzahlGeraete_max(ByVal AnzahlPole As Integer) As Integer
        Get
            If AnzahlPole = 1 Then
                ' wie viele einpolige dürfen vorhanden sein?
                Return 4
            Else
                Return 1
            End If
        End Get
    End Property

#Region "Zeichnen"

    ''' <summary>
    ''' Persistence is entirely in clsProjektDB. This class only hands itself over for Save and
    ''' Load.
    ''' </summary>
    Public Function Save(ByVal DB As clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Save
        Return clsProjektDB.Save(DB, Me)
    End Function

    Public Function Load(ByVal DB As clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Load
        Return clsProjektDB.Load(DB, Me)
    End Function

    ''' <summary>
    ''' A sealed device shows the translated "plomb" text in its symbol. This is why the Plombiert
    ''' setter clears SymbolVisual.
    ''' </summary>
    Protected Overrides ReadOnly Property SymbolText() As String
        Get
            If Me.Param_Plombiert Then
                Return Anwendung.Translate("plomb")
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' The base class fills the info rows first, and this method then overwrites row 2 (and row 3
    ''' for F/FLT/HAK) and row 7. The array must therefore have at least eight entries. Any
    ''' exception, including a short array or a missing Zweig, is reported through AppError.Message
    ''' and turns into False.
    ''' </summary>
    Public Overrides Function GetInfo(ByVal Position As Short, ByRef ProjektInfo() As clsDef.stcInfoZeile) As Boolean
        Try
            MyBase.GetInfo(Position, ProjektInfo)
            Dim bauform As String
            Dim typBezeichnung As String
            If ClassID = clsDef.enmClassID.Sicherung_F _
                  Or ClassID = clsDef.enmClassID.Sicherung_FLT _
                  Or ClassID = clsDef.enmClassID.Sicherung_HAK Then
                ' Only the -1 "not chosen" marker blanks the rows. Other IDs go through
                ' Bezeichnung, which is itself empty while the device is undefined.
                If Me.Param_SicherungID = -1 Then
                    bauform = ""
                    typBezeichnung = ""
                Else
                    bauform = Me.Param_Bauform
                    typBezeichnung = Me.Bezeichnung
                End If
                SetInfoZeile(ProjektInfo(2), Anwendung.Translate(cParam_Bauform), bauform)
                SetInfoZeile(ProjektInfo(3), Anwendung.Translate(cParam_Typ), typBezeichnung)
            Else
                If Me.Param_SicherungID = -1 Then
                    typBezeichnung = ""
                Else
                    typBezeichnung = Me.Bezeichnung
                End If
                SetInfoZeile(ProjektInfo(2), Anwendung.Translate(cParam_Typ), typBezeichnung)
            End If
            ' The load-current row needs the branch check results from Zweig.PruefenZweig and is
            ' left alone in the base version.
            If Not Anwendung.IstBasisversion Then
                SetInfoZeile(ProjektInfo(7), Anwendung.Translate("Laststrom"), Me.Zweig.PruefenZweig.LaststromInfo())
            End If
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function
#End Region

#Region "Strom/Spannungs-Prüfung"

    ''' <summary>
    ''' Minimum trip time on the second curve (SicherungID2). It returns -1 when no second ID is set
    ''' or the curve cannot be built. Unlike Abschaltzeit_min, it returns t_min's value without
    ''' mapping the AbschaltzeitTyp classification to the 0.001/3600 s substitutes.
    ''' </summary>
    Public Function Abschaltzeit2_min(ByVal Strom As Double) As Double

        Dim AbschaltzeitTyp As Schutz.clsSchutzkennlinie.enmAbschaltzeit
        If Me.Param_SicherungID2 > 0 Then
            Dim kennlinie As Schutz.clsSchutzkennlinie = GetKennlinie(Me.Param_SicherungID2)
            If kennlinie IsNot Nothing Then
                Return kennlinie.t_min(Strom, AbschaltzeitTyp)
            Else
                Return -1
            End If
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' The upper-limit counterpart of Abschaltzeit2_min. The same rules apply: -1 for a missing ID
    ''' or curve, and the raw t_max value otherwise.
    ''' </summary>
    Public Function Abschaltzeit2_max(ByVal Strom As Double) As Double
        Dim AbschaltzeitTyp As Schutz.clsSchutzkennlinie.enmAbschaltzeit
        If Me.Param_SicherungID2 > 0 Then
            Dim kennlinie As Schutz.clsSchutzkennlinie = GetKennlinie(Me.Param_SicherungID2)
            If kennlinie IsNot Nothing Then
                Return kennlinie.t_max(Strom, AbschaltzeitTyp)
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Builds a fresh curve object on every call from the service's lower and upper support points
    ''' for the catalogue entry. Any failure, such as an unknown ID, is reported without aborting
    ''' and yields Nothing. Every caller in this class maps Nothing to -1.
    ''' </summary>
    Public Function GetKennlinie(ByVal SicherungID As Integer) As Schutz.clsSchutzkennlinie
        Try
            With Schutz.clsSchutzService.GetInstanz
                Dim sich As Schutz.Sicherung = .Sicherung(SicherungID)
                Return New Schutz.clsSchutzkennlinie( _
                    .Stuetzpunkte.Kennlinie_min(sich), _
                    .Stuetzpunkte.Kennlinie_max(sich))
            End With
        Catch ex As Exception
            SyviNor.AppError.Message(ex, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only the pure residual-current device lacks overcurrent protection. LSFI counts as
    ''' overcurrent protection.
    ''' </summary>
    Public ReadOnly Property IstUeberstromSchutz() As Boolean Implements clsDef.ISchutzorgan.IstUeberstromSchutz
        Get
            Return ClassID <> clsDef.enmClassID.Sicherung_FI
        End Get
    End Property

    ''' <summary>
    ''' Upper trip time for a current, read from the SicherungID curve. t_max reports through
    ''' AbschaltzeitTyp whether the current fell on the curve. On the curve, the curve value is
    ''' returned. Oberhalb returns 0.001 s and Unterhalb returns 3600 s. Any other classification,
    ''' or a missing curve, returns -1, so callers must treat negative values as "unknown".
    ''' </summary>
    Public Function Abschaltzeit_max(ByVal Strom As Double, Optional ByVal SelektivitaetsPruefung As Boolean = False) As Double Implements clsDef.ISchutzorgan.Abschaltzeit_max
        'Selektivitätsprüfung als optionale Flag benötigt für die Parametrierung der Schutzorgane
        Dim kennlinie As Schutz.clsSchutzkennlinie = GetKennlinie(Me.Param_SicherungID)
        If Not kennlinie Is Nothing Then
            Dim AbschaltzeitTyp As Schutz.clsSchutzkennlinie.enmAbschaltzeit
            Dim AbschaltzeitBetrag As Double = kennlinie.t_max(Strom, AbschaltzeitTyp)
            Select Case AbschaltzeitTyp
                Case Schutz.clsSchutzkennlinie.enmAbschaltzeit.Kennlinie
                    Return AbschaltzeitBetrag
                Case Schutz.clsSchutzkennlinie.enmAbschaltzeit.Oberhalb
                    Return cAuschaltzeit_min
                Case Schutz.clsSchutzkennlinie.enmAbschaltzeit.Unterhalb
                    Return cAuschaltzeit_max
                Case Else
                    Return -1
            End Select
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Lower counterpart of Abschaltzeit_max. It uses t_min with the same substitutes: 0.001 s for
    ''' Oberhalb, 3600 s for Unterhalb, and -1 otherwise.
    ''' </summary>
    Public Function Abschaltzeit_min(ByVal Strom As Double, Optional ByVal SelektivitaetsPruefung As Boolean = False) As Double Implements clsDef.ISchutzorgan.Abschaltzeit_min
        Dim kennlinie As Schutz.clsSchutzkennlinie = GetKennlinie(Me.Param_SicherungID)
        If Not kennlinie Is Nothing Then
            Dim AbschaltzeitTyp As Schutz.clsSchutzkennlinie.enmAbschaltzeit
            Dim AbschaltzeitBetrag As Double = kennlinie.t_min(Strom, AbschaltzeitTyp)
            Select Case AbschaltzeitTyp
                Case Schutz.clsSchutzkennlinie.enmAbschaltzeit.Kennlinie
                    Return AbschaltzeitBetrag
                Case Schutz.clsSchutzkennlinie.enmAbschaltzeit.Oberhalb
                    Return cAuschaltzeit_min
                Case Schutz.clsSchutzkennlinie.enmAbschaltzeit.Unterhalb
                    Return cAuschaltzeit_max
                Case Else
                    Return -1
            End Select
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Fuse classes read the current from the upper curve at 5 s and throw if no catalogue device
    ''' is set (ID not above 0). Breakers and FI return Nennstrom, which for FI holds the residual
    ''' current. LSFI returns the smaller positive current. With the presets, 13 and 0.03 give 0.03.
    ''' </summary>
    Public ReadOnly Property Ausloesestrom_max() As Double
        Get

            If ClassID = clsDef.enmClassID.Sicherung_HAK _
            Or ClassID = clsDef.enmClassID.Sicherung_F _
            Or ClassID = clsDef.enmClassID.Sicherung_FLT Then
                If Me.Param_SicherungID > 0 Then
                    Return Me.Ausloesestrom1_max(5)
                Else
                    Throw New Exception("Illegaler Zustand")
                End If
            ElseIf ClassID = clsDef.enmClassID.Sicherung_FI _
            Or ClassID = clsDef.enmClassID.Sicherung_LS _
            Or ClassID = clsDef.enmClassID.Sicherung_SHLS Then
                Return Me.Param_Nennstrom
            ElseIf ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                If Me.Param_Nennstrom2 > 0 AndAlso Me.Param_Nennstrom2 < Me.Param_Nennstrom Then
                    Return Me.Param_Nennstrom2
                Else
                    Return Me.Param_Nennstrom
                End If
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads Nennstrom directly, so for FI this is the field that SetDefaultParameter fills with
    ''' 0.03.
    ''' </summary>
    Public ReadOnly Property SchutzorganNennstrom() As Double Implements clsDef.ISchutzorgan.SchutzorganNennstrom
        Get
            Return Me.Param_Nennstrom
        End Get
    End Property

    Public ReadOnly Property SchutzorganCharakteristik() As String Implements clsDef.ISchutzorgan.SchutzorganCharakteristik
        Get
            Return Me.Param_Charakteristik
        End Get
    End Property

    ''' <summary>
    ''' Currently the same value as SchutzorganNennstrom. There is no separate maximum parameter.
    ''' </summary>
    Public ReadOnly Property SchutzorganNennstrom_max() As Double Implements clsDef.ISchutzorgan.SchutzorganNennstrom_max
        Get
            Return Me.Param_Nennstrom
        End Get
    End Property

    ''' <summary>
    ''' State and reference device of a selectivity check. They are plain auto-properties that other
    ''' code sets. This class only stores them.
    ''' </summary>
    Public Property SelektivitaetStatus() As clsDef.enmSelektivitaetStatus Implements clsDef.ISchutzorgan.SelektivitaetStatus

    Public Property SelektivitaetBezugsSchutzorgan() As Netzeditor.clsDef.ISchutzorgan Implements Netzeditor.clsDef.ISchutzorgan.SelektivitaetBezugsSchutzorgan

    ''' <summary>
    ''' Current at which the upper curve reaches the given time. Ausloesestrom_max uses it with 5 s
    ''' for fuse classes. It returns -1 when the curve cannot be built.
    ''' </summary>
    Private Function Ausloesestrom1_max(ByVal Zeit As Double) As Double
        Dim kennlinie As Schutz.clsSchutzkennlinie = GetKennlinie(Me.Param_SicherungID)
        If Not kennlinie Is Nothing Then
            Dim AbschaltzeitTyp As Schutz.clsSchutzkennlinie.enmAbschaltzeit
            Return kennlinie.Ip_max(Zeit, AbschaltzeitTyp)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Same as Ausloesestrom1_max but on the lower curve, again -1 when the curve is missing.
    ''' </summary>
    Private Function Ausloesestrom1_min(ByVal Zeit As Double) As Double
        Dim kennlinie As Schutz.clsSchutzkennlinie = GetKennlinie(Me.Param_SicherungID)
        If Not kennlinie Is Nothing Then
            Dim AbschaltzeitTyp As Schutz.clsSchutzkennlinie.enmAbschaltzeit
            Return kennlinie.Ip_min(Zeit, AbschaltzeitTyp)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Current at the given time on the second curve's upper limit. It returns -1 when SicherungID2
    ''' is not positive or the curve is missing.
    ''' </summary>
    Public Function Ausloesestrom2_max(ByVal Zeit As Double) As Double
        ' 2. Sicherung wird bei LSFI verwendet  
        If Me.Param_SicherungID2 > 0 Then
            Dim kennlinie As Schutz.clsSchutzkennlinie = GetKennlinie(Me.Param_SicherungID2)
            If Not kennlinie Is Nothing Then
                Dim AbschaltzeitTyp As Schutz.clsSchutzkennlinie.enmAbschaltzeit
                Return kennlinie.Ip_max(Zeit, AbschaltzeitTyp)
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Lower-limit counterpart of Ausloesestrom2_max with the same -1 cases.
    ''' </summary>
    Public Function Ausloesestrom2_min(ByVal Zeit As Double) As Double
        If Me.Param_SicherungID2 > 0 Then
            Dim kennlinie As Schutz.clsSchutzkennlinie = GetKennlinie(Me.Param_SicherungID2)
            If Not kennlinie Is Nothing Then
                Dim AbschaltzeitTyp As Schutz.clsSchutzkennlinie.enmAbschaltzeit
                Return kennlinie.Ip_min(Zeit, AbschaltzeitTyp)
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

#End Region

    ''' <summary>
    ''' NT is the total number of poles across all grouped devices. FI/LSFI must be a single device,
    ''' may not sit on a PEN, and must match the conductors exactly. With PE that means at least two
    ''' outer conductors and NT equal to their count. Otherwise NT must be the outer conductors plus
    ''' one neutral: a 4-pole FI on 3 outer conductors passes, but fails with PE. Other classes fail
    ''' only with fewer poles than outer conductors.
    ''' </summary>
    Public Function HatVerschaltungsfehler(ByVal verschaltung As clsVerschaltung) As Boolean Implements clsObjekt.IVerschaltbar.HatVerschaltungsfehler
        Dim NT As Integer = Me.Param_AnzahlPole * Me.Param_AnzahlGeraete
        If ClassID = clsDef.enmClassID.Sicherung_FI OrElse ClassID = clsDef.enmClassID.Sicherung_LSFI Then
            If Me.Param_AnzahlGeraete > 1 Then
                Return True
            Else
                If verschaltung.Param_PEN = clsVerschaltung.enmPEN.PEN Then
                    Return True ' PEN darf an einem LS-Schalter nicht angeschlossen sein
                ElseIf verschaltung.Param_PEN = clsVerschaltung.enmPEN.PE Then
                    If verschaltung.AnzahlAussenleiter <= 1 Then
                        Return True
                    Else
                        Return NT <> verschaltung.AnzahlAussenleiter
                    End If
                Else
                    Return NT <> (verschaltung.AnzahlAussenleiter + 1)
                End If
            End If
        Else
            ' Example: three single-pole LS on three outer conductors give NT = 3, and 3 < 3 is
            ' False, so there is no error.
            Return NT < verschaltung.AnzahlAussenleiter
        End If
    End Function

    ''' <summary>
    ''' More poles than outer plus neutral conductors leaves it open which pole goes where. A 4-pole
    ''' fuse on 3 outer and 0 neutral conductors is ambiguous. FI and LSFI never are, because
    ''' HatVerschaltungsfehler already demands an exact match.
    ''' </summary>
    Public Function IsVerschaltungMehrdeutig(ByVal verschaltung As clsVerschaltung) As Boolean Implements clsObjekt.IVerschaltbar.IsVerschaltungMehrdeutig
        If ClassID = clsDef.enmClassID.Sicherung_FI OrElse ClassID = clsDef.enmClassID.Sicherung_LSFI Then
            Return False ' jeder verschaltbar
        Else
            Return Me.Param_AnzahlPole * Me.Param_AnzahlGeraete > (verschaltung.AnzahlAussenleiter + verschaltung.AnzahlNeutralleiter)
        End If
    End Function

    ''' <summary>
    ''' A plain flag for the IVerschaltbar interface. The constructor sets it to True, and no method
    ''' here reads it.
    ''' </summary>
    Public Property VerschaltungPruefen() As Boolean Implements clsObjekt.IVerschaltbar.VerschaltungPruefen
        Get
            Return _VerschaltungPrufen
        End Get
        Set(ByVal value As Boolean)
            _VerschaltungPrufen = value
        End Set
    End Property

#Region "Zeichnen"

    ''' <summary>
    ''' Short class label centred at 55 % of the VAP height. Each drawn class needs an entry here.
    ''' An unlisted class throws, which aborts the whole VAP drawing.
    ''' </summary>
    Private Sub drawTypText(ByVal dc As DrawingContext, ByVal xCur As Double, ByVal xWidth As Double)
        Dim typtext As String
        If ClassID = clsDef.enmClassID.Sicherung_FLT Then
            typtext = "SLT"
        ElseIf ClassID = clsDef.enmClassID.Sicherung_HAK Then
            typtext = "Si. HAK"
        ElseIf ClassID = clsDef.enmClassID.Sicherung_F Then
            typtext = "Si."
        ElseIf ClassID = clsDef.enmClassID.Sicherung_FI Then
            typtext = "FI"
        ElseIf ClassID = clsDef.enmClassID.Sicherung_LSFI Then
            typtext = "FI-LS"
        ElseIf ClassID = clsDef.enmClassID.Sicherung_LS Then
            typtext = "LS"
        ElseIf ClassID = clsDef.enmClassID.Sicherung_SHLS Then
            typtext = "SLS"
        Else
            Throw New Exception("Unbekannter Sicherungstyp")
        End If
        dc.DrawTextCentered(typtext, New Point(xCur, 0.55 * Me.VAPHoehe), xWidth, FontWeights.Bold, 7, False)
    End Sub

    ''' <summary>
    ''' The half frame is drawn first, and the class-specific layout goes over it. All layouts
    ''' finish the same way: connection circles for PolGes * AnzahlGeraete terminals, the print
    ''' title at 70 % height, and the equipment code 17 units below it.
    ''' </summary>
    Protected Overrides Sub UpdateVisualVAP(ByVal dc As System.Windows.Media.DrawingContext)
        ' =======================================================================================================
        ' HAK, D, DII, DIII
        ' =======================================================================================================
        DrawHalbrahmenVAP(dc, 0, 0)
        Dim Fld_Breite As Double
        Select Case ClassID
            Case clsDef.enmClassID.Sicherung_HAK, clsDef.enmClassID.Sicherung_FLT, clsDef.enmClassID.Sicherung_F
                ' Vertikales Element
                Dim PolGes As Integer = Math.Max(Me.Param_AnzahlPole, 1)
                ' One field per pole of every device. A HAK (width 200) with 3 poles and 1 device
                ' gets 66.67 per field, a fuse radius of min(7, 26.67) = 7 and a core radius of
                ' min(2, 16.67) = 2.
                Fld_Breite = Me.VAPBreite / (Me.Param_AnzahlGeraete * PolGes)
                Dim Breite As Double = Math.Min(7, Fld_Breite * 0.8 / 2)
                Dim Breite2 As Double = Math.Min(2, Fld_Breite * 0.5 / 2)
                ' xCur is an Integer, so each step rounds. For 66.67-wide fields the x positions
                ' are 0, 67 and 134.
                Dim xCur As Integer = 0
                For iGeraet As Integer = 0 To Me.Param_AnzahlGeraete * PolGes - 1
                    ' The housing and, for FLT, the switch-disconnector outline are drawn once per
                    ' device at its first pole and span all of its poles.
                    If iGeraet Mod PolGes = 0 Then
                        dc.DrawRectangle(Brushes.White, Me.VAPPen, New Rect(xCur, 0.3 * Me.VAPHoehe, Fld_Breite * PolGes, 0.4 * Me.VAPHoehe))
                        If ClassID = clsDef.enmClassID.Sicherung_FLT Then
                            dc.DrawRectangle(Nothing, Me.VAPPen, New Rect(xCur + 4, 0.42 * Me.VAPHoehe - 6, Fld_Breite * PolGes - 8, 0.08 * Me.VAPHoehe + 12))
                            dc.DrawRectangle(Brushes.Gray, Nothing, New Rect(xCur + 7, 0.42 * Me.VAPHoehe - 8, Fld_Breite * PolGes - 14, 2))
                        End If
                    End If
                    ' NH fuses get a rectangular cartridge. Every other Bauform gets the round
                    ' screw-in cap: an outlined ring, a grey body and a black centre.
                    If Left(Me.Param_Bauform, 2) = "NH" Then
                        dc.DrawRectangle(Nothing, Me.VAPPen, New Rect(xCur + 0.37 * Fld_Breite - 1, 0.42 * Me.VAPHoehe - 3, 0.26 * Fld_Breite + 2, 0.08 * Me.VAPHoehe + 6))
                        dc.DrawRectangle(Brushes.Gray, Nothing, New Rect(xCur + 0.37 * Fld_Breite, 0.42 * Me.VAPHoehe, 0.26 * Fld_Breite, 0.08 * Me.VAPHoehe))
                    Else
                        dc.DrawEllipse(Nothing, Me.VAPPen, New Point(xCur + Fld_Breite / 2, 0.45 * Me.VAPHoehe), Breite + 1, Breite + 1)
                        dc.DrawEllipse(Brushes.Gray, Nothing, New Point(xCur + Fld_Breite / 2, 0.45 * Me.VAPHoehe), Breite, Breite)
                        dc.DrawEllipse(Brushes.Black, Nothing, New Point(xCur + Fld_Breite / 2, 0.45 * Me.VAPHoehe), Breite2, Breite2)
                    End If
                    If iGeraet Mod PolGes = 0 Then
                        drawTypText(dc, xCur, Fld_Breite * PolGes)
                    End If
                    xCur = CInt(xCur + Fld_Breite)
                Next iGeraet
                Me.DrawAnschlusskreise(dc, PolGes * Me.Param_AnzahlGeraete)
                dc.DrawTextCentered(Me.PrintTitel, New Point(0, 0.7 * Me.VAPHoehe), Me.VAPBreite, FontWeights.Normal, 7, False)
                Me.DrawBMK(dc, 0.7 * Me.VAPHoehe + 17)
            Case clsDef.enmClassID.Sicherung_FI, clsDef.enmClassID.Sicherung_LSFI
                ' At least two poles. The grey bar below starts at 1.2 field widths, inside the
                ' device's second pole field, which always exists under this minimum.
                Dim PolGes As Integer = Math.Max(Me.Param_AnzahlPole, 2)
                Fld_Breite = Me.VAPBreite / Me.Param_AnzahlGeraete
                Dim xCur As Integer = 0
                For iGeraet As Integer = 0 To Me.Param_AnzahlGeraete - 1
                    dc.DrawRectangle(Brushes.White, Me.VAPPen, New Rect(xCur, 0.3 * Me.VAPHoehe, Fld_Breite, 0.4 * Me.VAPHoehe))
                    drawTypText(dc, xCur, Fld_Breite)
                    xCur = CInt(xCur + Fld_Breite)
                Next
                ' The second pass re-divides each device width by its pole count. The switch marks
                ' are drawn only at the first pole of each device.
                Fld_Breite = Me.VAPBreite / Me.Param_AnzahlGeraete / PolGes
                xCur = 0
                For iGeraet As Integer = 0 To Me.Param_AnzahlGeraete * PolGes - 1
                    If iGeraet Mod PolGes = 0 Then
                        dc.DrawRectangle(Nothing, Me.VAPPen, New Rect(xCur + 0.1 * Fld_Breite, 0.4 * Me.VAPHoehe, 0.8 * Fld_Breite, 0.1 * Me.VAPHoehe))
                        dc.DrawRectangle(Brushes.Black, Me.VAPPen, New Rect(xCur + 0.2 * Fld_Breite, 0.43 * Me.VAPHoehe, 0.6 * Fld_Breite, 0.01 * Me.VAPHoehe))
                        dc.DrawRectangle(Brushes.Gray, Me.VAPPen, New Rect(xCur + 1.2 * Fld_Breite, 0.4 * Me.VAPHoehe, 0.6 * Fld_Breite, 0.02 * Me.VAPHoehe))
                    End If
                    xCur = CInt(xCur + Fld_Breite)
                Next
                Me.DrawAnschlusskreise(dc, PolGes * Me.Param_AnzahlGeraete)
                dc.DrawTextCentered(Me.PrintTitel, New Point(0, 0.7 * Me.VAPHoehe), Me.VAPBreite, FontWeights.Normal, 7, False)
                Me.DrawBMK(dc, 0.7 * Me.VAPHoehe + 17)
            ' One housing and label per device, then a switch mark on every pole.
            Case clsDef.enmClassID.Sicherung_LS, clsDef.enmClassID.Sicherung_SHLS
                Dim PolGes As Integer = Math.Max(Me.Param_AnzahlPole, 1)
                Fld_Breite = Me.VAPBreite / Me.Param_AnzahlGeraete
                Dim xCur As Integer = 0
                For iGeraet As Integer = 0 To Me.Param_AnzahlGeraete - 1
                    dc.DrawRectangle(Brushes.White, Me.VAPPen, New Rect(xCur, 0.3 * Me.VAPHoehe, Fld_Breite, 0.4 * Me.VAPHoehe))
                    drawTypText(dc, xCur, Fld_Breite)
                    xCur = CInt(xCur + Fld_Breite)
                Next
                Fld_Breite = Me.VAPBreite / Me.Param_AnzahlGeraete / PolGes
                xCur = 0
                For iGeraet As Integer = 0 To Me.Param_AnzahlGeraete * PolGes - 1
                    dc.DrawRectangle(Nothing, Me.VAPPen, New Rect(xCur + 0.1 * Fld_Breite, 0.4 * Me.VAPHoehe, 0.8 * Fld_Breite, 0.1 * Me.VAPHoehe))
                    dc.DrawRectangle(Brushes.Black, Me.VAPPen, New Rect(xCur + 0.2 * Fld_Breite, 0.43 * Me.VAPHoehe, 0.6 * Fld_Breite, 0.01 * Me.VAPHoehe))
                    xCur = CInt(xCur + Fld_Breite)
                Next
                ' Only plain LS gets the extra line per device. SHLS stays without it.
                If ClassID = clsDef.enmClassID.Sicherung_LS Then
                    Fld_Breite = Me.VAPBreite / Me.Param_AnzahlGeraete
                    xCur = 0
                    For iGeraet As Integer = 0 To Me.Param_AnzahlGeraete - 1
                        ' Überstromauslöser
                        dc.DrawLine(Me.VAPPen, New Point(xCur + 0.2 * Fld_Breite, 0.43 * Me.VAPHoehe + 1.5 - 0.5), New Point(xCur + 0.8 * Fld_Breite, 0.43 * Me.VAPHoehe + 1.5 - 0.5))
                        xCur = CInt(xCur + Fld_Breite)
                    Next
                End If
                Me.DrawAnschlusskreise(dc, PolGes * Me.Param_AnzahlGeraete)
                dc.DrawTextCentered(Me.PrintTitel, New Point(0, 0.7 * Me.VAPHoehe), Me.VAPBreite, FontWeights.Normal, 7, False)
                Me.DrawBMK(dc, 0.7 * Me.VAPHoehe + 17)
            Case Else
                Throw New Exception("Unbekannter Sicherungstyp.")
        End Select
    End Sub


    ''' <summary>
    ''' Every variant of this class has a single-line plan drawing.
    ''' </summary>
    Public Overrides ReadOnly Property SLPHasVisual() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The SLP flags an error for either an invalid or an ambiguous wiring, the same two checks
    ''' whose messages UpdateVisualSLP prints.
    ''' </summary>
    Protected Overrides ReadOnly Property SLPHatFehler() As Boolean
        Get
            Return HatVerschaltungsfehler(Me.Zweig.Verschaltung) OrElse IsVerschaltungMehrdeutig(Me.Zweig.Verschaltung)
        End Get
    End Property

    ''' <summary>
    ''' Mirrors the symbol when it is connected from above. With several grouped devices each gets
    ''' its own trip marks. Neutral protection decides whether N is drawn with a contact. After the
    ''' class-specific symbol and the title, at most one red message is printed. An invalid pole
    ''' count takes precedence over an ambiguous connection.
    ''' </summary>
    Protected Overrides Sub UpdateVisualSLP(ByVal dc As DrawingContext, ByVal info As clsObjekt.SLPUpdateInfo)
        Dim bSpiegeln As Boolean = Me.SLPIsObenAngeschlossen
        Dim einzelgeraete As Boolean = Param_AnzahlGeraete > 1
        Dim isSchutzN As Boolean = isNeutralleiterSchutz()
        Select Case ClassID
            Case clsDef.enmClassID.Sicherung_FI, _
                 clsDef.enmClassID.Sicherung_LS, _
                 clsDef.enmClassID.Sicherung_SHLS, _
                 clsDef.enmClassID.Sicherung_LSFI
                drawSLP_LS_FI(dc, bSpiegeln, isSchutzN, einzelgeraete)
            Case clsDef.enmClassID.Sicherung_HAK, _
                 clsDef.enmClassID.Sicherung_F
                drawSLP_F(dc, isSchutzN)
            Case clsDef.enmClassID.Sicherung_FLT
                drawSLP_FLT(dc, bSpiegeln, isSchutzN)

            Case Else
                Throw New Exception("Unbekannte Sicherungsart: " & CInt(ClassID))
        End Select
        drawTitelSLP(dc)

        If HatVerschaltungsfehler(Zweig.Verschaltung) Then
            dc.DrawTextEx("Ungültige Polzahl", New Point(110, 80), 150, FontWeights.Bold, Brushes.Red, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        ElseIf IsVerschaltungMehrdeutig(Zweig.Verschaltung) Then
            dc.DrawTextEx("Anschluss mehrdeutig", New Point(110, 80), 150, FontWeights.Bold, Brushes.Red, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        End If
    End Sub

    ''' <summary>
    ''' Title at y = 50 and equipment code at y = 20, both at x = 110 and 85 wide. The code is cut
    ''' to 50 characters and skipped when blank.
    ''' </summary>
    Private Sub drawTitelSLP(ByVal dc As DrawingContext)
        dc.DrawTextEx(Me.PrintTitel, New Point(110, 50), 85, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        If Not String.IsNullOrWhiteSpace(Me.BMK) Then
            dc.DrawTextEx(Microsoft.VisualBasic.Left(Me.BMK, 50), New Point(110, 20), 85, FontWeights.Normal, Brushes.Black, clsDef.SLPTheme.FontSizeElement, TextAlignment.Left, False)
        End If
    End Sub

    ''' <summary>
    ''' Arrowhead whose tip is at (xStart, yStart). A shaft runs 10 left and 5 down, and two short
    ''' strokes leave from that lower point.
    ''' </summary>
    Public Shared Sub DrawPfeilSpitzeSLP(ByVal dc As DrawingContext, ByVal xStart As Double, ByVal yStart As Double, ByVal pen As Pen)
        dc.DrawLine(xStart, yStart, xStart - 10, yStart + 5, pen)
        dc.DrawLine(xStart - 10, yStart + 5, xStart - 10 + 1, yStart, pen)
        dc.DrawLine(xStart - 10, yStart + 5, xStart - 10 + 5, yStart + 6, pen)
    End Sub

    ''' <summary>
    ''' Conductors are laid out 20 units apart by index, and PE is skipped. Unprotected conductors
    ''' get a straight line. Protected ones get a break with a diagonal blade from (x-15, 35) to (x,
    ''' 65). Trip marks are drawn on the first protected conductor only, or on each one for grouped
    ''' single devices. letzterL tracks the last protected conductor for the coupling line.
    ''' </summary>
    Private Sub drawSLP_LS_FI(ByVal dc As DrawingContext, ByVal bSpiegeln As Boolean, ByVal isSchutzN As Boolean, ByVal einzelgeraete As Boolean)
        Dim ersterL As Integer = -1
        Dim letzterL As Integer = 0
        If bSpiegeln Then
            Me.pushSpiegeltransform(dc)
        End If
        For Each info As clsVerschaltung.LeiterInfo In Me.Zweig.Verschaltung.GetLeiterInfo
            If Not info.IsPE Then
                Dim x As Double = info.Index * 20
                If (Not info.IsL) AndAlso (Not isSchutzN) Then
                    dc.DrawLine(x, 0, x, 100, SLPLinePen)
                Else
                    letzterL = info.Index
                    dc.DrawLine(x, 0, x, 35, SLPLinePen)
                    dc.DrawLine(x - 15, 35, x, 65, SLPLinePen)
                    dc.DrawLine(x, 65, x, 100, SLPLinePen)
                    If Me.ClassID = clsDef.enmClassID.Sicherung_SHLS Then
                        ' Querbalken
                        dc.DrawLine(x - 3, 35, x + 3, 35, SLPLinePen)
                    End If
                    If ersterL = -1 OrElse einzelgeraete Then
                        ersterL = info.Index
                        Dim xx As Double = x
                        Dim dy As Double = 0
                        ' For LSFI the arrow is shifted 3 left and 6 up, so the second arrow for
                        ' the breaker part fits below it.
                        If Me.ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                            xx = x - 3
                            dy = -6
                        End If

                        ' Sicherung: Pfeilspitze
                        DrawPfeilSpitzeSLP(dc, xx - 7.5, 50 + dy, SLPLinePenLight)
                        ' FI and LSFI add the three-stroke mark left of the arrow. LSFI's copy
                        ' follows the same shift.
                        If Me.ClassID = clsDef.enmClassID.Sicherung_FI OrElse Me.ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                            dc.DrawLine(xx - 20, 56 + dy, xx - 24, 58 + dy, SLPLinePenLight)
                            dc.DrawLine(xx - 20, 56 + dy, xx - 22.5, 56 + dy - 5, SLPLinePenLight)
                            dc.DrawLine(xx - 20, 56 + dy, xx - 17.5, 56 + dy + 5, SLPLinePenLight)
                        End If

                        If Me.ClassID = clsDef.enmClassID.Sicherung_LSFI Then
                            ' zweiten Anteil (LS) hervorheben
                            DrawPfeilSpitzeSLP(dc, x - 4.5, 56, SLPLinePenLight)
                        End If

                        If Me.ClassID = clsDef.enmClassID.Sicherung_SHLS Then
                            dc.DrawRectangle(Nothing, SLPLinePenLight, New Rect(x - 20, 74, 16, 19))
                            dc.DrawTextEx("S", New Point(x - 20, 77), 16, FontWeights.Normal, Brushes.Black, 10, TextAlignment.Center, bSpiegeln)
                        End If
                    End If
                End If
            End If
        Next info
        ' The mirror transform is popped before the coupling line, so that line is never mirrored.
        If bSpiegeln Then
            Me.popSpiegeltransform(dc)
        End If
        ' For a coupled multi-pole device, a dotted line at y = 50 joins the first and last
        ' protected conductor. With indexes 1 and 3 it runs from 14.5 to 50.5.
        If Not einzelgeraete And Not (ersterL = letzterL) Then
            dc.DrawLine(ersterL * 20 - 7.5 + 2, 50, letzterL * 20 - 7.5 - 2, 50, clsDef.SLPTheme.PenDot)
        End If
    End Sub

    ''' <summary>
    ''' Fuse symbol with no mirroring. Each non-PE conductor is a straight line, and every outer
    ''' conductor (or every conductor under neutral protection) gets a 14 x 40 box centred on it
    ''' between y = 30 and 70.
    ''' </summary>
    Private Sub drawSLP_F(ByVal dc As DrawingContext, ByVal isSchutzN As Boolean)
        For Each info As clsVerschaltung.LeiterInfo In Me.Zweig.Verschaltung.GetLeiterInfo
            If Not info.IsPE Then
                Dim x As Double = info.Index * 20
                dc.DrawLine(x, 0, x, 100, SLPLinePen)
                If info.IsL OrElse isSchutzN Then
                    dc.DrawRectangle(Nothing, SLPLinePen, New Rect(x - 7, 30, 14, 40))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Like the LS contact but with a gap at 30-35, a small circle at y = 33 and a crossbar at y =
    ''' 30. The four lines after the comment close a quadrilateral around the blade.
    ''' </summary>
    Private Sub drawSLP_FLT(ByVal dc As DrawingContext, ByVal bSpiegeln As Boolean, ByVal isSchutzN As Boolean)
        If bSpiegeln Then
            Me.pushSpiegeltransform(dc)
        End If
        For Each info As clsVerschaltung.LeiterInfo In Me.Zweig.Verschaltung.GetLeiterInfo
            If Not info.IsPE Then
                Dim x As Double = info.Index * 20
                If (Not info.IsL) AndAlso Not isSchutzN Then
                    dc.DrawLine(x, 0, x, 100, SLPLinePen)
                Else
                    dc.DrawLine(x, 0, x, 30, SLPLinePen)
                    dc.DrawLine(x - 15, 35, x, 65, SLPLinePen)
                    dc.DrawLine(x, 65, x, 100, SLPLinePen)

                    dc.DrawEllipse(Nothing, SLPLinePen, New Point(x, 33), 3, 3)
                    dc.DrawLine(x - 5, 30, x + 5, 30, SLPLinePen)

                    ' Pfeilspitze
                    dc.DrawLine(x - 2.5 + 4, 58, x - 2.5 - 4, 62, SLPLinePen)
                    dc.DrawLine(x - 2.5 - 4, 62, x - 15 + 2.5 - 4, 42, SLPLinePen)
                    dc.DrawLine(x - 15 + 2.5 - 4, 42, x - 15 + 2.5 + 4, 38, SLPLinePen)
                    dc.DrawLine(x - 15 + 2.5 + 4, 38, x - 2.5 + 4, 58, SLPLinePen)
                End If
            End If
        Next info
        If bSpiegeln Then
            Me.popSpiegeltransform(dc)
        End If
    End Sub

    ''' <summary>Spezialfall für Neutralleitersicherung. Dann stellt die Verschaltungsinformation selbst ein Problem dar:
    ''' Einzelne N-Anschlüsse dürfen unverbunden bleiben, aber in der Verschaltungsinformation wird von einem N-Stern ausgegangen,
    ''' der falsch gezeichnet wird.</summary>
    Private Function isNeutralleiterSchutz() As Boolean
        If Me.Zweig.Verschaltung.AnzahlNeutralleiter = 0 Then
            Return False
        End If
        Return (Param_AnzahlPole * Param_AnzahlGeraete) > Me.Zweig.Verschaltung.AnzahlAussenleiter
    End Function

#End Region

End Class
