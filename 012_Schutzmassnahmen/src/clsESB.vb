''' <summary>
''' Keeps a dictionary of named resistances, currents and voltages (clsESB_Item by ID) and computes
''' fault currents, contact and fault voltages for TN, TT and IT systems into that same dictionary.
''' Other classes register inputs through Add, either as a fixed value or as a delegate that is
''' evaluated on every read. Berechnung drives each run in a fixed order: InitBerechnung resets
''' stored values and loads the private input fields, InitKennungen captures the subscript texts
''' once, Berechnen checks the fault flags, and one Berechnung_* routine writes its results back
''' through Add. Results are read through the default Wert property or the absolute-value
''' properties.
''' </summary>
Public Class clsESB
    ''' <summary>
    ''' Keyed by IDs such as "R_K" or "I_F". Within this class only Add and Copy change it, and they
    ''' only create or overwrite entries, so a result entry stays listed between runs.
    ''' </summary>
    Public Liste As Dictionary(Of String, clsESB_Item)

    Private Resourcen As InstromKernel.clsResourcen

#Region "Variablen für Berechnungen"

    ''' <summary>
    ''' Inputs copied from the entries of the same name by InitBerechnung on every run. A missing
    ''' entry, or a reset entry with no delegate, yields NaN.
    ''' </summary>
    Private U_0 As Double
    Private U_12 As Double
    Private X_T As Double
    Private R_1 As Double
    Private R_4 As Double
    Private R_7a As Double
    Private R_7b As Double
    Private R_7aPE As Double
    Private R_7bPE As Double
    Private R_Fa As Double
    Private R_Fb As Double
    Private R_K As Double
    Private R_ZPA As Double
    Private R_EI As Double
    Private R_16 As Double
    Private R_4PE As Double
    Private R_1PE As Double
    Private R_ST As Double
    Private R_ET As Double
    ''' <summary>
    ''' Subscript texts used as K2 of result entries. They are filled once by InitKennungen, and "#"
    ''' is used where the named entry did not exist at that time.
    ''' </summary>
    Private K2_K As String
    Private K2_F As String
    Private K2_B As String
    Private K2_Fa As String
    Private K2_Fb As String
    Private K2_ZPA As String
    Private K2_EI As String
    Private K2_ST As String
    Private K2_ET As String

#End Region

    ''' <summary>
    ''' Limits InitKennungen to the first Berechnung, so subscripts of entries registered or
    ''' relabelled later are not picked up.
    ''' </summary>
    Private _InitKennungen As Boolean = False
    Public Sub New(ByVal Resourcen As InstromKernel.clsResourcen)
        Me.Resourcen = Resourcen
        Liste = New Dictionary(Of String, clsESB_Item)
    End Sub

    ''' <summary>
    ''' Creates the entry or overwrites it. On an existing item a delegate already bound is not
    ''' cleared, and GetWert still prefers that delegate over the value set here.
    ''' </summary>
    Public Sub Add(ByVal ID As String, ByVal K1 As String, ByVal K2 As String, ByVal Einheit As String, ByVal Wert As Double)
        Dim esb As clsESB_Item = Nothing
        If Liste.TryGetValue(ID, esb) Then
            With esb
                .K1 = K1
                .K2 = K2
                .Einheit = Einheit
                .SetWert = Wert
            End With
        Else
            Liste.Add(ID, New clsESB_Item(K1, K2, Einheit, Wert))
        End If
    End Sub
    ''' <summary>
    ''' Same create-or-overwrite as the value overload, but binds a delegate so the value is
    ''' computed at each read. On an existing item the stored value is left unchanged.
    ''' </summary>
    Public Sub Add(ByVal ID As String, ByVal K1 As String, ByVal K2 As String, ByVal Einheit As String, ByVal WertDelegate As clsESB_Item.BestimmeWert)
        Dim esb As clsESB_Item = Nothing
        If Liste.TryGetValue(ID, esb) Then
            With esb
                .K1 = K1
                .K2 = K2
                .Einheit = Einheit
                .WertDelegate = WertDelegate
            End With
        Else
            Liste.Add(ID, New clsESB_Item(K1, K2, Einheit, WertDelegate))
        End If
    End Sub
    ''' <summary>
    ''' Kopiert die werte von einem Eintrag auf einen anderen
    ''' </summary>
    ''' <param name="ID_source">Referenz-ID</param>
    ''' <param name="ID_Dest">Ziel-ID (wird auch angelegt)</param>
    Public Sub Copy(ByVal ID_source As String, ByVal ID_Dest As String)
        Dim esb_dest As clsESB_Item = Nothing
        ' The indexer throws KeyNotFoundException for an unknown ID_source before anything is
        ' changed.
        Dim esb_source As clsESB_Item = Liste(ID_source)

        If Liste.TryGetValue(ID_Dest, esb_dest) Then
            With esb_dest
                .K1 = esb_source.K1
                .K2 = esb_source.K2
                .Einheit = esb_source.Einheit
                .WertDelegate = esb_source.WertDelegate
                ' The destination receives the source's delegate and a snapshot of its current
                ' value. It therefore follows the source's delegate where one exists, and
                ' otherwise keeps the copied number.
                .SetWert = esb_source.GetWert
            End With
        Else
            Liste.Add(ID_Dest, New clsESB_Item(esb_source.K1, esb_source.K2, esb_source.Einheit, esb_source.WertDelegate, esb_source.GetWert))
        End If
        esb_source = Nothing
    End Sub

    ''' <summary>
    ''' Returns False and changes nothing for an unknown ID. Unlike Add, it never creates the entry.
    ''' </summary>
    Public Function SetWert(ByVal ID As String, ByVal Wert As Double) As Boolean
        Dim esb As clsESB_Item = Nothing
        If Liste.TryGetValue(ID, esb) Then
            esb.SetWert = Wert
            Return True
        Else
            Return False
        End If
    End Function
    Private Function GetWert(ByVal ID As String) As Double
        Dim esb As clsESB_Item = Nothing
        If Liste.TryGetValue(ID, esb) Then
            GetWert = esb.GetWert
        Else
            ' NaN marks a missing entry. Wert maps it to 0, while the named properties pass it on.
            GetWert = Double.NaN
        End If
    End Function
    Private Function GetK2(ByVal ID As String) As String
        Dim esb As clsESB_Item = Nothing
        If Liste.TryGetValue(ID, esb) Then
            GetK2 = esb.K2
        Else
            GetK2 = "#"
        End If
    End Function
    ''' <summary>
    ''' Each of these properties reports the magnitude of its entry, so sign information from the
    ''' calculation is dropped. A missing or reset entry stays NaN, because Math.Abs keeps NaN.
    ''' </summary>
    Public ReadOnly Property I_K() As Double
        Get
            Return Math.Abs(GetWert("I_K"))
        End Get
    End Property
    Public ReadOnly Property U_F() As Double
        Get
            Return Math.Abs(GetWert("U_F"))
        End Get
    End Property
    Public ReadOnly Property U_B() As Double
        Get
            Return Math.Abs(GetWert("U_B"))
        End Get
    End Property
    Public ReadOnly Property I_F() As Double
        Get
            Return Math.Abs(GetWert("I_F"))
        End Get
    End Property
    Public ReadOnly Property I_Fa() As Double
        Get
            Return Math.Abs(GetWert("I_Fa"))
        End Get
    End Property
    Public ReadOnly Property I_Fb() As Double
        Get
            Return Math.Abs(GetWert("I_Fb"))
        End Get
    End Property
    ''' <summary>
    ''' Keeps the sign and turns NaN (missing or reset) into 0. For example, I_Fa after two IT
    ''' faults reads negative here but is positive through I_Fa.
    ''' </summary>
    Default Public ReadOnly Property Wert(ByVal ID As String) As Double
        Get
            Dim w As Double = GetWert(ID)
            If Double.IsNaN(w) Then
                Return 0
            Else
                Return w
            End If
        End Get
    End Property

    Public ReadOnly Property Berechnen() As Boolean
        Get
            With clsMain.Eingabedaten
                ' Select Case True takes the first case whose expression is True. If exactly one
                ' flag is set, the result is True. If both are set, only IT qualifies. If neither
                ' is set, the result is False.
                Select Case True
                    Case ESB_Base.FehlerA OrElse ESB_Base.FehlerB
                        Select Case True
                            Case ESB_Base.FehlerA AndAlso ESB_Base.FehlerB
                                Return .Netzsystem.Typ = clsNetzsystem.enumTyp.IT
                            Case Else
                                Return True
                        End Select
                    Case Else
                        Return False
                End Select
            End With
        End Get
    End Property

    Public Function Berechnung() As Boolean
        ' Reset and reload happen on every call, before the Berechnen check. When Berechnen is
        ' False, the value-backed results of the previous run therefore read NaN, or 0 through
        ' Wert.
        InitBerechnung()
        If Not _InitKennungen Then
            InitKennungen()
            _InitKennungen = True
        End If
        If Berechnen Then
            With clsMain.Eingabedaten
                ' Berechnen has already rejected both faults for TN and TT, so only IT needs to
                ' distinguish one fault from two.
                Select Case .Netzsystem.Typ
                    Case clsNetzsystem.enumTyp.TN
                        Berechnung_TN()
                    Case clsNetzsystem.enumTyp.TT
                        Berechnung_TT()
                    Case clsNetzsystem.enumTyp.IT
                        Select Case True
                            Case ESB_Base.FehlerA AndAlso ESB_Base.FehlerB
                                Berechnung_IT_2_Fehler()
                            Case Else
                                Berechnung_IT_1_Fehler()
                        End Select
                End Select
            End With
        End If
        Return True
    End Function

    Private Sub InitKennungen()
        K2_K = GetK2("R_K")
        ' The contact and fault-current subscripts come from resource texts, not from list
        ' entries.
        K2_B = Resourcen.Text("Var_Subscript_Beruehrung")
        K2_F = Resourcen.Text("Var_Subscript_Fehlerstrom")
        K2_Fa = GetK2("R_Fa")
        K2_Fb = GetK2("R_Fb")
        K2_ZPA = GetK2("R_ZPA")
        K2_EI = GetK2("R_EI")
        K2_ET = GetK2("R_ET")
        K2_ST = GetK2("R_ST")
    End Sub
    ''' <summary>
    ''' Lädt die Variablen in die eigenen Widerstandsvariablen
    ''' </summary>
    Private Sub InitBerechnung()

        'Liste zurücksetzen
        For Each esb As clsESB_Item In Liste.Values
            ' Reset sets only the stored value to NaN. Delegate-backed items still return their
            ' delegate's result, so the reads below get live values for those and NaN for
            ' value-only ones.
            esb.Reset()
        Next

        U_0 = GetWert("U_0")
        U_12 = GetWert("U_12")
        X_T = GetWert("X_T")
        R_1 = GetWert("R_1")
        R_4 = GetWert("R_4")
        R_7a = GetWert("R_7a")
        R_7b = GetWert("R_7b")
        R_Fa = GetWert("R_Fa")
        R_Fb = GetWert("R_Fb")
        R_7aPE = GetWert("R_7aPE")
        R_7bPE = GetWert("R_7bPE")
        R_K = GetWert("R_K")
        R_ZPA = GetWert("R_ZPA")
        R_EI = GetWert("R_EI")
        R_16 = GetWert("R_16")
        R_4PE = GetWert("R_4PE")
        R_1PE = GetWert("R_1PE")
        R_ST = GetWert("R_ST")
        R_ET = GetWert("R_ET")
    End Sub

    Private Sub Berechnung_TN()

        Dim R_147 As Double
        Dim R_KZPA As Double
        Dim R_EI16 As Double
        Dim R_47PE As Double
        ' Fills four combinations shared with TT. R_47PE is only assigned when FehlerA is set,
        ' which is why it is used only on the FehlerA branches.
        TN_TT_Schritt_4(R_147, R_KZPA, R_EI16, R_47PE)
        'Schritt 5
        Dim Rs_PE As Double
        Dim Rs_EI2 As Double
        Dim Rs_EI1 As Double
        If ESB_Base.FehlerA Then
            ' Writes the three converted resistances into Rs_PE, Rs_EI2 and Rs_EI1. Fault A uses
            ' R_47PE, which already contains R_7aPE, and fault B uses R_4PE alone.
            KFI.clsSchaltung.Dreieck(R_1PE, R_47PE, R_EI16, Rs_PE, Rs_EI2, Rs_EI1) '1. Stern-Dreieck
        Else
            KFI.clsSchaltung.Dreieck(R_1PE, R_4PE, R_EI16, Rs_PE, Rs_EI2, Rs_EI1)
        End If
        Add("Rs_PE", "R", "PE", "Ω", Rs_PE)
        Add("Rs_EI2", "R'", String.Concat(K2_EI, "2"), "Ω", Rs_EI2)
        Add("Rs_EI1", "R'", String.Concat(K2_EI, "1"), "Ω", Rs_EI1)

        Dim R_KST As Double
        ' For fault B, R_7aPE belongs to the body path. For fault A, it is already part of R_47PE
        ' above, so it is not counted twice.
        If ESB_Base.FehlerA Then
            R_KST = KFI.clsSchaltung.Reihe(R_KZPA, R_ST)
        Else
            R_KST = KFI.clsSchaltung.Reihe(R_7aPE, R_KZPA, R_ST)
        End If
        Add("R_KST", "R'", String.Concat(K2_K, K2_ST), "Ω", R_KST)
        ' R'_KST is R_KST parallel to Rs_EI2; the earth side R_E is R_ET parallel to Rs_EI1.
        Dim R_KSTEI2 As Double = KFI.clsSchaltung.Parallel(R_KST, Rs_EI2)
        Dim R_E As Double = KFI.clsSchaltung.Parallel(R_ET, Rs_EI1)
        Add("Rs_KST", "R'", String.Concat(K2_K, K2_ST), "Ω", R_KSTEI2)
        Add("R_E", "R", "E", "Ω", R_E)

        ' R_EK chains the earth side with the body side, and R_R puts that chain against Rs_PE as
        ' the return path used in R_ges.
        Dim R_EK As Double = KFI.clsSchaltung.Reihe(R_E, R_KSTEI2)
        Add("R_EK", "R", String.Concat("E", K2_K), "Ω", R_EK)
        Dim R_R As Double = KFI.clsSchaltung.Parallel(R_EK, Rs_PE)
        Add("R_R", "R", "R", "Ω", R_R)

        Dim R_ges As Double
        Dim R_F As Double
        If ESB_Base.FehlerA Then
            R_F = R_Fa
        Else
            R_F = R_Fb
        End If
        ' Reactance and resistance are combined as a magnitude. For example, U_0 = 230 V, X_T =
        ' 0.3 Ω and R_ges = 0.4 Ω give a denominator of 0.5 Ω and I_F = 460 A.
        R_ges = R_R + R_147 + R_F
        Dim I_F As Double = U_0 / Math.Sqrt(Math.Pow(X_T, 2) + Math.Pow(R_ges, 2))
        ' The same current is stored under the fault-specific ID and under I_F, so both the
        ' I_Fa/I_Fb and I_F properties see it.
        If ESB_Base.FehlerA Then
            Add("I_Fa", "I", K2_Fa, "A", I_F)
        Else
            Add("I_Fb", "I", K2_Fb, "A", I_F)
        End If
        Add("I_F", "I", K2_F, "A", I_F)
        Dim Is_PE As Double
        Dim I_EK As Double
        ' Stromteilung writes its two branch currents into the last two arguments, in the order
        ' the branches are passed.
        KFI.clsSchaltung.Stromteilung(I_F, Rs_PE, R_EK, Is_PE, I_EK)
        Add("Is_PE", "I'", "PE", "A", Is_PE)
        Add("I_EK", "I", String.Concat("E", K2_K), "A", I_EK)

        Dim I_KSTb As Double
        Dim Is_EI2 As Double
        ' I_EK is split twice, once against the body side (giving I_KSTb) and once against the
        ' earth side (giving I_ET). Both are then used for the differences below.
        KFI.clsSchaltung.Stromteilung(I_EK, Rs_EI2, R_KST, Is_EI2, I_KSTb)
        Dim Is_EI1 As Double
        Dim I_ET As Double
        KFI.clsSchaltung.Stromteilung(I_EK, Rs_EI1, R_ET, Is_EI1, I_ET)
        Dim I_EI As Double = I_KSTb - I_ET
        If ESB_Base.ZPA_vorhanden Then
            Add("I_KST", "I", String.Concat(K2_K, K2_ST), "A", I_KSTb)
        Else
            Add("I_KST", "I", K2_K, "A", I_KSTb)
        End If


        Add("I_ET", "I", K2_ET, "A", I_ET)
        Add("I_EI", "I", K2_EI, "A", I_EI)


        Add("Is_EI1", "I'", String.Concat(K2_EI, "1"), "A", Is_EI1)
        Add("Is_EI2", "I'", String.Concat(K2_EI, "2"), "A", Is_EI2)

        ' Currents of the remaining sections are taken as differences from I_F, not from further
        ' splits.
        Dim I_4PE As Double = I_F - I_KSTb
        Dim I_1PE As Double = I_F - I_ET
        Add("I_4PE", "I", "4PE", "A", I_4PE)
        Add("I_1PE", "I", "1PE", "A", I_1PE)

        Dim I_K As Double
        Dim I_ZPA As Double
        ' Without ZPA, the whole body-path current passes R_K and I_ZPA is 0. The I_KST label
        ' above drops the ST subscript in the same case.
        If ESB_Base.ZPA_vorhanden Then
            KFI.clsSchaltung.Stromteilung(I_KSTb, R_K, R_ZPA, I_K, I_ZPA)
        Else
            I_K = I_KSTb
            I_ZPA = 0
        End If
        Add("I_K", "I", K2_K, "A", I_K)
        Add("I_ZPA", "I", K2_ZPA, "A", I_ZPA)

        ' For example, I_K = 2 A and R_K = 10 Ω give U_B = 20 V. Adding I_KSTb = 3 A through R_ST
        ' = 5 Ω gives U_F = 35 V.
        Dim U_B As Double = I_K * R_K

        Dim U_F As Double = U_B + I_KSTb * R_ST

        Add("U_B", "U", K2_B, "V", U_B)
        Add("U_F", "U", K2_F, "V", U_F)


    End Sub
    ''' <summary>
    ''' Follows the TN steps without the star-delta conversion. The PE path for the chosen fault is
    ''' combined directly with R_EI16, and the earth resistance R_ET is chained in front.
    ''' </summary>
    Private Sub Berechnung_TT()
        Dim R_147 As Double
        Dim R_KZPA As Double
        Dim R_EI16 As Double
        Dim R_47PE As Double
        TN_TT_Schritt_4(R_147, R_KZPA, R_EI16, R_47PE)
        Dim R_PE As Double
        Dim R_KST As Double
        If ESB_Base.FehlerA Then
            R_PE = KFI.clsSchaltung.Reihe(R_47PE, R_EI16)
            R_KST = KFI.clsSchaltung.Reihe(R_KZPA, R_ST)
        Else
            R_PE = KFI.clsSchaltung.Reihe(R_4PE, R_EI16)
            R_KST = KFI.clsSchaltung.Reihe(R_7aPE, R_KZPA, R_ST)
        End If
        Add("Rs_PE", "R", "PE", "Ω", R_PE)
        Add("R_KST", "R'", String.Concat(K2_K, K2_ST), "Ω", R_KST)
        Dim R_KSTEI As Double = KFI.clsSchaltung.Parallel(R_KST, R_PE)
        ' The body path against the PE path, stored as Rs_EI.
        Add("Rs_EI", "R'", K2_EI, "Ω", R_KSTEI)
        Dim R_EK As Double = KFI.clsSchaltung.Reihe(R_ET, R_KSTEI)
        ' R_EK is stored under the ID R_R, the same ID TN uses for its return resistance, so
        ' displays read one key for both systems.
        Add("R_R", "R", "R", "Ω", R_EK)

        Dim R_ges As Double
        Dim R_F As Double
        If ESB_Base.FehlerA Then
            R_F = R_Fa
        Else
            R_F = R_Fb
        End If
        R_ges = R_EK + R_147 + R_F
        Dim I_F As Double = U_0 / Math.Sqrt(Math.Pow(X_T, 2) + Math.Pow(R_ges, 2))
        If ESB_Base.FehlerA Then
            Add("I_Fa", "I", K2_Fa, "A", I_F)
        Else
            Add("I_Fb", "I", K2_Fb, "A", I_F)
        End If
        Add("I_F", "I", K2_F, "A", I_F)
        Dim Is_PE As Double
        Dim I_KST As Double
        ' I_F splits between the PE path and the body path. Unlike TN, there is no separate
        ' earth-side split.
        KFI.clsSchaltung.Stromteilung(I_F, R_PE, R_KST, Is_PE, I_KST)
        Add("Is_PE", "I'", "PE", "A", Is_PE)
        If ESB_Base.ZPA_vorhanden Then
            Add("I_KST", "I", String.Concat(K2_K, K2_ST), "A", I_KST)
        Else
            Add("I_KST", "I", K2_K, "A", I_KST)
        End If
        Dim I_K As Double
        Dim I_ZPA As Double
        If ESB_Base.ZPA_vorhanden Then
            KFI.clsSchaltung.Stromteilung(I_KST, R_K, R_ZPA, I_K, I_ZPA)
        Else
            I_K = I_KST
            I_ZPA = 0
        End If
        Add("I_K", "I", K2_K, "A", I_K)
        Add("I_ZPA", "I", K2_ZPA, "A", I_ZPA)
        Dim U_B As Double = I_K * R_K

        Dim U_F As Double = U_B + I_KST * R_ST

        Add("U_B", "U", K2_B, "V", U_B)
        Add("U_F", "U", K2_F, "V", U_F)
    End Sub
    ''' <summary>
    ''' Führt den Kürzungsschritt 4 (D.1.5.3.2) bei den ersten 4 Berechnungsfällen aus
    ''' </summary>
    ''' <param name="R_147">Summe aus R_1, R_4 und R_7</param>
    ''' <param name="R_KZPA">Berechnung von R_K und R_ZPA parallel</param>
    ''' <param name="R_EI16">Summe aus R_EI und R_16</param>
    ''' <param name="R_47PE">Summe aus R_4 und R_7 auf PE-Seite</param>
    Private Sub TN_TT_Schritt_4(ByRef R_147 As Double, ByRef R_KZPA As Double, ByRef R_EI16 As Double, ByRef R_47PE As Double)
        'Schritt 4
        If ESB_Base.FehlerA Then
            ' The fault A loop runs through R_1, R_4 and R_7a, and the fault B loop additionally
            ' includes R_7bPE.
            R_147 = KFI.clsSchaltung.Reihe(R_1, R_4, R_7a)
        Else
            R_147 = KFI.clsSchaltung.Reihe(R_1, R_4, R_7b, R_7bPE)
        End If
        Add("R_147", "R", "147", "Ω", R_147)

        If ESB_Base.ZPA_vorhanden Then
            R_KZPA = KFI.clsSchaltung.Parallel(R_K, R_ZPA)
            Add("R_KZPA", "R", K2_K & K2_ZPA, "Ω", R_KZPA)
        Else
            R_KZPA = R_K
            Add("R_KZPA", "R", K2_K, "Ω", R_KZPA)
        End If

        R_EI16 = KFI.clsSchaltung.Reihe(R_EI, R_16)
        Add("R_EI16", "R", K2_EI & "16", "Ω", R_EI16)

        ' Left unassigned for fault B, so the caller's local keeps its default of 0 and is not
        ' read on that branch.
        If ESB_Base.FehlerA Then
            R_47PE = KFI.clsSchaltung.Reihe(R_4PE, R_7aPE)
            Add("R_47PE", "R", "47PE", "Ω", R_47PE)
        End If
    End Sub
    ''' <summary>
    ''' Berechnet für 1 Fehler im IT-System
    ''' </summary>
    Private Sub Berechnung_IT_1_Fehler()

        ' A single IT fault produces no loop in this model. All fault currents, I_K, U_B and U_F
        ' are stored as 0, and clsFI reports no tripping for IT.
        Dim I_F As Double = 0
        Dim I_K As Double = 0
        If ESB_Base.FehlerA Then
            Add("I_Fa", "I", K2_Fa, "A", I_F)
        Else
            Add("I_Fb", "I", K2_Fb, "A", I_F)
        End If
        Add("I_F", "I", K2_F, "A", I_F)
        Add("I_K", "I", K2_K, "A", I_K)

        Dim U_B As Double = 0

        Dim U_F As Double = 0

        Add("U_B", "U", K2_B, "V", U_B)
        Add("U_F", "U", K2_F, "V", U_F)
    End Sub

    ''' <summary>
    ''' Berechnet für 2 Fehler im IT-System
    ''' </summary>
    Private Sub Berechnung_IT_2_Fehler()

        'Ersatzspannungsquellen
        Copy("U_0", "U_0a")
        ' Both source entries take U_0 along with its delegate and current value. Copy throws if
        ' U_0 was never registered.
        Copy("U_0", "U_0b")
        '               I_K
        '               R_K
        ' I_F  I_F/2      I_ZPA    R_ZPA
        ' --------------------------------
        'R_1 R_4
        ' R_7(a,b)      R_EI     R_16
        '(R_7aPE)
        'R_1PE         R_4PE
        '
        'Verm. Auftragsklärung vom 30.05.2013
        'ESB_IT2Fehler_inkl. ZPA.pdf

        'Schritt 1/2

        Dim R_KZPA As Double
        If ESB_Base.ZPA_vorhanden Then
            R_KZPA = KFI.clsSchaltung.Parallel(R_K, R_ZPA)
            Add("R_KZPA", "R", K2_K & K2_ZPA, "Ω", R_KZPA)
        Else
            R_KZPA = R_K
            Add("R_KZPA", "R", K2_K, "Ω", R_KZPA)
        End If


        'Schritt 3a
        Dim R_2T As Double = 2 * X_T
        'R_7aPE wird hier als theoretischer R angenommen
        Dim R_147 As Double = KFI.clsSchaltung.Reihe(R_1, R_4, R_7a) _
                            + KFI.clsSchaltung.Reihe(R_1, R_4, R_7b)
        ' Body path for two faults: the body combination chained with R_ST, R_4PE, R_16 and R_EI.
        ' R_147 adds both fault-side paths, and X2_T holds twice X_T.
        Dim Rs_EIKZPA As Double = KFI.clsSchaltung.Reihe(R_KZPA, R_ST, R_4PE, R_16, R_EI)
        Add("X2_T", "2*X", "T", "Ω", R_2T)
        Add("Rs_147", "R'", "147", "Ω", R_147)
        Add("Rs_EI", "R'", K2_EI, "Ω", Rs_EIKZPA)

        'Schritt 3b
        Dim R_PEEIKZPA As Double = KFI.clsSchaltung.Parallel(R_7aPE, Rs_EIKZPA)
        ' R_7aPE in parallel with the body path. R_R chains this with R_7bPE, and R_V chains 2*X_T
        ' with both fault paths.
        Add("Rs_7aPE", "R'", "7aPE", "Ω", R_PEEIKZPA)
        Dim R_R As Double = KFI.clsSchaltung.Reihe(R_PEEIKZPA, R_7bPE) 'Fehlt in Dokumentation
        Dim R_V As Double = KFI.clsSchaltung.Reihe(R_2T, R_147)        'Fehlt in Dokumentation
        Add("R_R", "R", "R", "Ω", R_R)
        Add("R_V", "R", "V", "Ω", R_V)

        '-------------- FEHL?
        '        |  
        '      ( V )  <-- (R_V)
        '        |   |    |
        '        E   E   (R_R)
        '        |   |    |
        '-------------- PEN
        Dim I_F As Double
        ' The loop current is the line voltage U_12 over a plain sum. For example, U_12 = 400 V
        ' and R_R + R_V + R_Fa + R_Fb = 2 Ω give I_Fb = 200 A.
        Dim I_Fb As Double = U_12 / (R_R + R_V + R_Fa + R_Fb)
        'Achtung: Da in der Praxis bei 2 Fehlern die Leitung
        'von Ra mit negativer Richtung berechnet wird, kommt es zu einem negativen Strom.
        I_F = -I_Fb
        ' With that example, I_Fa is stored as -200 A and I_F as 200 A, so I_F always holds the
        ' magnitude.
        Add("I_Fb", "I", String.Concat(K2_F, "b"), "A", I_Fb)
        Add("I_Fa", "I", String.Concat(K2_F, "a"), "A", I_F)
        Add("I_F", "I", K2_F, "A", Math.Abs(I_F))

        '               
        '              PEN -----
        '               |      |
        '              Is_7aPE (Is_PEN)
        '               |      |         R_KZPA
        '               E      Is_EZPA  -------  -----> I_K
        '               |      |          |      |
        '               --------          ---------
        Dim Is_7aPE As Double
        Dim Is_EI As Double
        ' The split uses the signed I_F. The I_K, U_B and U_F properties report magnitudes,
        ' whatever sign these results carry.
        KFI.clsSchaltung.Stromteilung(I_F, R_7aPE, Rs_EIKZPA, Is_7aPE, Is_EI)
        Add("I_7aPE", "I", "7aPE", "A", Is_7aPE)

        If ESB_Base.ZPA_vorhanden Then
            Add("I_EI", "I", K2_EI, "A", Is_EI)
        Else
            ' Without ZPA, I_EI carries the body subscript K2_K.
            Add("I_EI", "I", K2_K, "A", Is_EI)
        End If

        'Kontrolle erfolgt über Anzeige im Arbeitsblatt
        Dim I_K As Double
        Dim I_ZPA As Double
        If ESB_Base.ZPA_vorhanden Then
            KFI.clsSchaltung.Stromteilung(Is_EI, R_K, R_ZPA, I_K, I_ZPA)
        Else
            I_K = Is_EI
            I_ZPA = 0
        End If

        Add("I_K", "I", K2_K, "A", I_K)
        Add("I_ZPA", "I", K2_ZPA, "A", I_ZPA)

        ' U_F adds the drop over R_ST caused by the whole body-path current Is_EI, not only I_K.
        Dim U_B As Double = I_K * R_K
        Dim U_F As Double = U_B + Is_EI * R_ST

        Add("U_B", "U", K2_B, "V", U_B)
        Add("U_F", "U", K2_F, "V", U_F)
    End Sub
End Class
