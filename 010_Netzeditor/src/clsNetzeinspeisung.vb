' Represents a network feed-in point whose settings are kept as strings in the inherited Param
' dictionary. The constructor fills in defaults, and typed Param_* properties convert those
' strings with Val and Str through the default Parameter property. The Parameter setter normalizes
' some values and clears SymbolVisual when a value that the symbol depends on changes. Changing
' the network system also updates the conductor setup held in _Verschaltung. The feed-in links to
' at most one upstream clsVerteilung, and its symbol and info rows differ between the TN system,
' with NS or MS feed-in, and any other system.
Imports Netzeditor.clsNetzBearbeiten
Imports InstromKernel.Anwendung
Imports SyviNor
Imports SyviNor.clsTools

Public Class clsNetzeinspeisung
    Inherits clsObjekt
    Implements clsObjekt.IConnectOUT
    Implements clsObjekt.IVerschaltung

    ''' <summary>
    ''' The single upstream distribution, or Nothing while the feed-in is unconnected.
    ''' </summary>
    Private Out_Verteilung As clsVerteilung = Nothing

    ''' <summary>
    ''' Conductor setup created in the constructor. updateVerschaltung keeps it in step with the
    ''' network system.
    ''' </summary>
    Private _Verschaltung As clsVerschaltung

    Public Sub New(ByVal Netz As clsNetz)
        MyBase.New(Netz, clsDef.enmClassID.Netzeinspeisung)

        ' Defaults have to be in Param before CreateOUT and updateVerschaltung run, because
        ' updateVerschaltung reads Param_NetzSystem.
        Param(cParam_NetzSystem) = "TN"
        Param(cParam_EinspeisungTyp) = "NS"

        ' Str puts a leading space before non-negative numbers (" 400"). Val skips it again when
        ' the value is read back.
        Param(cParam_Un) = Str(400.0)
        ' Derived from the Un set just above, so 400 × 1.05 gives about 420 V operating voltage.
        ' This line must stay after the Un default.
        Param(cParam_Ub) = Str(Param_Un * 1.05)
        Param(cParam_TT_RA) = "4"
        Param(cParam_Netz_SKQ) = "500"
        Param(cParam_Netz_IKQ) = "2"
        Param(cParam_Trafo_Ur) = "400"
        Param(cParam_Trafo_Sr) = "630"
        Param(cParam_Trafo_Uk) = "6"
        Param(cParam_Trafo_Pk) = "6.3"
        Param(cParam_Trafo_Anzahl) = "1"
        Param(cParam_U_zul) = "3"
        Param(cParam_Netz_RX) = "0.4"

        _Verschaltung = clsVerschaltung.CreateOUT(Me, Param)
        updateVerschaltung()
    End Sub

    Public Overrides Property Param_Name As String
        Get
            ' A blank stored name shows the translated default label. The stored value stays
            ' blank.
            If Trim(MyBase.Param_Name) = "" Then
                Return Translate("Netzeinspeisung")
            Else
                Return MyBase.Param_Name
            End If
        End Get
        Set(value As String)
            MyBase.Param_Name = value
        End Set
    End Property


#Region "Dynamische Parameter"

    Public Overrides Default Property Parameter(ByVal Name As String) As String
        Get
            Select Case Name
                Case cParam_NetzSystem
                    ' A missing or empty network system reads as "TN", so the TN branches
                    ' elsewhere also apply to such objects.
                    If String.IsNullOrEmpty(Param(cParam_NetzSystem)) Then
                        Return "TN"
                    Else
                        Return Param(cParam_NetzSystem)
                    End If
                Case cParam_EinspeisungTyp
                    Return Param(cParam_EinspeisungTyp)
                Case Else
                    ' Every other name is passed straight through to the Param dictionary.
                    Return Param(Name)
            End Select
        End Get
        Set(value As String)
            Select Case Name
                Case Is = cParam_NetzSystem
                    ' Setting the current value again returns early, so the symbol and conductor
                    ' setup are left untouched.
                    If Param(cParam_NetzSystem) = value Then Exit Property

                    Param(cParam_NetzSystem) = value
                    SymbolVisual = Nothing
                    ' The network system decides PEN or separate N/PE, so the conductor setup has
                    ' to follow it.
                    updateVerschaltung()
                Case Is = cParam_EinspeisungTyp
                    ' Normalizes the input: blank or "NS" in any case and spacing stores "NS", and
                    ' everything else, e.g. "ms " or "x", stores "MS".
                    Dim s As String = UCase(Trim(value))
                    If s = "NS" OrElse s = "" Then
                        Param(cParam_EinspeisungTyp) = "NS"
                    Else
                        Param(cParam_EinspeisungTyp) = "MS"
                    End If
                    SymbolVisual = Nothing
                Case Else
                    ' Only keys that already exist are updated. Unknown names are ignored without
                    ' an error, so new parameters need a default in the constructor.
                    If Param.ContainsKey(Name) Then
                        Param(Name) = value
                        Select Case Name
                            ' These three values feed the symbol, so SymbolVisual is cleared just
                            ' as for the two cases above.
                            Case cParam_Trafo_Sr, cParam_Netz_IKQ, cParam_Trafo_Anzahl
                                SymbolVisual = Nothing
                        End Select
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Key names for the Param dictionary, shared by the constructor, the Parameter property and
    ''' the typed properties.
    ''' </summary>
    Private Const cParam_NetzSystem = "NetzSystem"       'Param_NetzSystem Name = "NetzSystem"
    Private Const cParam_EinspeisungTyp = "EinspeisungTyp" 'Param_EinspeisungTyp Name = "EinspeisungTyp"

    Private Const cParam_Un = "Un"                       'Param_Un Name = "Un"
    Private Const cParam_Ub = "Ub"                       'Param_Ub Name = "Ub"
    Private Const cParam_TT_RA = "TT_RA"                 'Param_TT_RA Name = "TT_RA"
    Private Const cParam_Netz_SKQ = "Netz_SKQ"           'Param_Netz_SKQ Name = "Netz_SKQ"
    Private Const cParam_Netz_IKQ = "Netz_IKQ"           'Param_Netz_IKQ Name = "Netz_IKQ"
    Private Const cParam_Trafo_Ur = "Trafo_Ur"           'Param_Trafo_Ur Name = "Trafo_Ur"
    Private Const cParam_Trafo_Sr = "Trafo_Sr"           'Param_Trafo_Sr Name = "Trafo_Sr"
    Private Const cParam_Trafo_Uk = "Trafo_Uk"           'Param_Trafo_Uk Name = "Trafo_Uk"
    Private Const cParam_Trafo_Pk = "Trafo_Pk"           'Param_Trafo_Pk Name = "Trafo_Pk"
    Private Const cParam_Trafo_Anzahl = "Trafo_Anzahl"   'Param_Trafo_Anzahl Name = "Trafo_Anzahl"
    Private Const cParam_U_zul = "U_zul"                 'Param_U_zul Name = "U_zul"
    Private Const cParam_Netz_RX = "Netz_RX"             'Param_Netz_RX Name = "Netz_RX"

    'Parameter
    '
    Public Property Param_NetzSystem As String
        Get
            Return Parameter(cParam_NetzSystem)
        End Get
        Set(value As String)
            Parameter(cParam_NetzSystem) = value
        End Set
    End Property

    Public Property Param_EinspeisungTyp As String
        Get
            Return Parameter(cParam_EinspeisungTyp)
        End Get
        Set(value As String)
            Parameter(cParam_EinspeisungTyp) = value
        End Set
    End Property

    Public Property Param_Un As Double
        Get
            ' Val reads the leading number and gives 0 for text that does not start with one.
            Return Val(Parameter(cParam_Un))
        End Get
        Set(value As Double)
            Parameter(cParam_Un) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property
    Public ReadOnly Property Param_Un0 As Double
        Get
            ' Phase-to-neutral value rounded to one decimal, e.g. 400 / √3 = 230.94… gives 230.9.
            Return Math.Round(Param_Un / Math.Sqrt(3), 1)
        End Get
    End Property

    Public Property Param_Ub As Double
        Get
            Return Val(Parameter(cParam_Ub))
        End Get
        Set(value As Double)
            Parameter(cParam_Ub) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property
    Public ReadOnly Property Param_Ub0 As Double
        Get
            ' Same conversion for the operating voltage, e.g. about 420 / √3 gives 242.5.
            Return Math.Round(Param_Ub / Math.Sqrt(3), 1)
        End Get
    End Property

    Public Property Param_TT_RA As Double
        Get
            Return Val(Parameter(cParam_TT_RA))
        End Get
        Set(value As Double)
            Parameter(cParam_TT_RA) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Netz_SKQ As Double
        Get
            Return Val(Parameter(cParam_Netz_SKQ))
        End Get
        Set(value As Double)
            Parameter(cParam_Netz_SKQ) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Netz_IKQ As Double
        Get
            Return Val(Parameter(cParam_Netz_IKQ))
        End Get
        Set(value As Double)
            Parameter(cParam_Netz_IKQ) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Trafo_Ur As Double
        Get
            Return Val(Parameter(cParam_Trafo_Ur))
        End Get
        Set(value As Double)
            Parameter(cParam_Trafo_Ur) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Trafo_Sr As Double
        Get
            Return Val(Parameter(cParam_Trafo_Sr))
        End Get
        Set(value As Double)
            Parameter(cParam_Trafo_Sr) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Trafo_Uk As Double
        Get
            Return Val(Parameter(cParam_Trafo_Uk))
        End Get
        Set(value As Double)
            Parameter(cParam_Trafo_Uk) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Trafo_Pk As Double
        Get
            Return Val(Parameter(cParam_Trafo_Pk))
        End Get
        Set(value As Double)
            Parameter(cParam_Trafo_Pk) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Trafo_Anzahl As Integer
        Get
            ' CInt rounds the parsed number to the nearest integer, with halves going to the even
            ' neighbour. The setter stores the count with CStr, so it gets no leading space.
            Return CInt(Val(Parameter(cParam_Trafo_Anzahl)))
        End Get
        Set(value As Integer)
            Parameter(cParam_Trafo_Anzahl) = CStr(value)
        End Set
    End Property

    Public Property Param_U_zul As Double
        Get
            Return Val(Parameter(cParam_U_zul))
        End Get
        Set(value As Double)
            Parameter(cParam_U_zul) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

    Public Property Param_Netz_RX As Double
        Get
            Return Val(Parameter(cParam_Netz_RX))
        End Get
        Set(value As Double)
            Parameter(cParam_Netz_RX) = Str(ZahlSignifikant(value, 5))
        End Set
    End Property

#End Region

#Region "Verschaltung"

    Public ReadOnly Property Verschaltung As clsVerschaltung Implements clsObjekt.IVerschaltung.Verschaltung
        Get
            Return _Verschaltung
        End Get
    End Property

#End Region

#Region "Verbindung zum vorgelagerten Verteilungen"

    'Verbindung zum vorgelagerten Verteilungsnetz
    '
    Public Function ConnectOUT(ByVal Objekt As Netzeditor.clsObjekt, Optional ByVal Klemme As Int16 = 1) As Boolean Implements Netzeditor.clsObjekt.IConnectOUT.ConnectOUT
        ' Accepts only object types that clsETNetz allows above a feed-in. Klemme is ignored
        ' because there is a single slot, and a new connection replaces the old one.
        If clsETNetz.IsValidConnection(CShort(ClassID), CShort(Objekt.ClassID)) Then
            Out_Verteilung = CType(Objekt, Netzeditor.clsVerteilung)
            Return True
        Else
            Return False
        End If
    End Function

    'Löschen der Verbindung zum vorgelagerten  Verteilungsnetz
    '
    Public Function DisconnectOUT(ByVal Objekt As Netzeditor.clsObjekt) As Boolean Implements Netzeditor.clsObjekt.IConnectOUT.DisconnectOUT
        ' Clears whatever is connected, without comparing it to the argument. Returns False only
        ' if nothing was connected.
        If Out_Verteilung Is Nothing Then Return False
        Out_Verteilung = Nothing
        Return True
    End Function

    'vorgelagerte Verteilungen sind nur für Angangobjekte von Relevanz.
    '
    Public Function Anzahl_Out() As Short Implements Netzeditor.clsObjekt.IConnectOUT.Anzahl_Out
        ' Always reports exactly one upstream slot.
        Return 1
    End Function

    'Ermittlung des vorgelagerten Verteilungsnetzes
    '
    Public Function Get_ConnectionOUT(ByRef Objekt As Netzeditor.clsObjekt, Optional ByVal Klemme As Int16 = 1) As Boolean Implements Netzeditor.clsObjekt.IConnectOUT.Get_ConnectionOUT
        ' Always succeeds. Objekt is Nothing when no upstream is connected.
        Objekt = Out_Verteilung
        Return True
    End Function
#End Region

#Region "Kopieren"

    Public Function CopyConnect(ByVal oSrc As clsNetzeinspeisung,
                                ByVal dictObjektZuordnung As Dictionary(Of clsObjekt, clsObjekt)) As Boolean
        ' A source without an upstream leaves this copy's link unchanged and counts as success.
        If oSrc.Out_Verteilung Is Nothing Then
            Return True
        Else
            ' TryGetValue writes directly into Out_Verteilung. If the source's upstream was not
            ' copied, the link becomes Nothing and the function returns False.
            Return dictObjektZuordnung.TryGetValue(oSrc.Out_Verteilung, Out_Verteilung)
        End If
    End Function
#End Region

#Region "Berechnung Verschaltung"

    Private Sub updateVerschaltung()
        ' A feed-in always supplies all three phases. Only the neutral arrangement depends on the
        ' system.
        _Verschaltung.Param_Leiter = clsVerschaltung.LeiterFlags.L1 Or
                                     clsVerschaltung.LeiterFlags.L2 Or
                                     clsVerschaltung.LeiterFlags.L3

        ' TN uses a combined PEN conductor, and every other system uses separate N and PE.
        If Param_NetzSystem = "TN" Then
            _Verschaltung.Param_PEN = clsVerschaltung.enmPEN.PEN
        Else
            _Verschaltung.Param_PEN = clsVerschaltung.enmPEN.N_PE
        End If
    End Sub

#End Region

#Region "Symbol"

    Public ReadOnly Property SymbolID As Integer
        Get
            ' Symbol 1 is used only for a TN system with MS feed-in. All other combinations use 0.
            If Param_NetzSystem = "TN" Then
                If Param_EinspeisungTyp = "NS" Then
                    Return 0
                Else
                    Return 1
                End If
            Else
                Return 0
            End If
        End Get
    End Property
    Protected Overrides ReadOnly Property SymbolText As String
        Get
            If Param_NetzSystem = "TN" Then
                Dim s As String
                If Param_EinspeisungTyp = "NS" Then
                    ' s starts as Nothing, which &= treats as empty. The NS symbol shows the
                    ' short-circuit current read from Netz, e.g. "2 kA".
                    s &= Netz.Param_Netz_IKQ & " kA"
                Else
                    ' With more than one transformer a count prefix is added, e.g. "2 x 630 kVA".
                    ' A single transformer shows only "630 kVA".
                    If Param_Trafo_Anzahl > 1 Then
                        s &= Param_Trafo_Anzahl & " x "
                    End If

                    s &= Netz.Param_Trafo_Sr & " kVA"
                End If
                Return s
            Else
                Return ""
            End If
        End Get
    End Property
#End Region

#Region "ProjektInfo"

    Public Overrides Function GetInfo(ByVal Position As Short, ByRef ProjektInfo() As clsDef.stcInfoZeile) As Boolean
        Try
            ' The base class fills its rows first, and the rows set below overwrite them by index.
            ' ProjektInfo must therefore reach index 11.
            MyBase.GetInfo(Position, ProjektInfo)

            ' The shown values come from Netz, not from this object's own parameters. Only the
            ' transformer count below is read from this object.
            Dim s1 As String = Netz.Param_Un & " V"
            Dim s2 As String = Netz.Param_Ub & " V"
            Dim s3 As String = Netz.Param_U_zul & " %"


            Dim s7 As String = ""
            Dim s8 As String = ""
            Dim s9 As String = ""
            Dim s10 As String = ""
            Dim s11 As String = ""

            Dim s12 As String = ""
            Dim s13 As String = ""

            Dim s14 As String = ""

            ' Only the text for the branch that is displayed is built. The others stay empty.
            If Netz.Param_NetzSystem = "TN" Then
                If Netz.Param_EinspeisungTyp = "MS" Then
                    s7 = Netz.Param_Netz_SKQ & " MVA"
                    s8 = Netz.Param_Trafo_Ur & " V"
                    s9 = Netz.Param_Trafo_Sr & " kVA"
                    s10 = Netz.Param_Trafo_Uk & " %"
                    s11 = Netz.Param_Trafo_Pk & " kW"
                Else
                    s12 = Netz.Param_Netz_IKQ & " kA"
                    s13 = Format(Netz.Param_Netz_RX, "0.0")
                End If
            Else
                ' Formats the earth-conductor resistance with the unit Ω through FormatEinheit.
                s14 = FormatEinheit(Netz.Param_TT_RA, "Ω", "", " ", "", 3, 1.0E-20, 1)
            End If

            SetInfoZeile(ProjektInfo(1), Translate("Nennspannung"), s1)
            SetInfoZeile(ProjektInfo(2), Translate("Betriebsspannung"), s2)
            SetInfoZeile(ProjektInfo(3), Translate("Zulässiger Spannungsfall"), s3)
            SetInfoZeile(ProjektInfo(4), Translate("Netztyp"), Netz.Param_NetzSystem)

            ' Rows 1–4 are the same for every system. TN with MS fills rows 5 and 7–11, TN with NS
            ' fills rows 7–8, and every other system fills only row 7.
            If Netz.Param_NetzSystem = "TN" Then
                If Netz.Param_EinspeisungTyp = "MS" Then
                    SetInfoZeile(ProjektInfo(5), Translate("Anzahl"), CStr(Param_Trafo_Anzahl))
                    SetInfoZeile(ProjektInfo(7), Translate("Kurzschlussleistung"), s7)
                    SetInfoZeile(ProjektInfo(8), Translate("Nennspg (nieders.)"), s8)
                    SetInfoZeile(ProjektInfo(9), Translate("Nennleistung"), s9)
                    SetInfoZeile(ProjektInfo(10), Translate("rel. Kurzschlussspg"), s10)
                    SetInfoZeile(ProjektInfo(11), Translate("Kurzschlussverluste"), s11)
                Else
                    SetInfoZeile(ProjektInfo(7), Translate("einpol. KS-Strom"), s12)
                    SetInfoZeile(ProjektInfo(8), Translate("Verhältnis R/X"), s13)
                End If
            Else
                SetInfoZeile(ProjektInfo(7), Translate("Erdleiterwiderstand"), s14)
            End If

            Return True
        Catch ex As Exception
            ' Any error is reported and gives False. Rows written before the error stay filled.
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

#End Region

End Class
