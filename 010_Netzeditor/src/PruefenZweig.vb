''' <summary>
''' Berechnung und Prüfung eines Zweiges: Zweigströme aus dem Lastfluss, Impedanzen der Leitung,
''' Strombegrenzung, Staffelung, Selektivität, Abschaltzeiten und Spannungsfall.
''' </summary>
Public Class PruefenZweig
    Implements clsObjekt.IStrom

    ''' <summary>
    ''' Widerstand bei 70 °C bezogen auf 20 °C: 1 + 0,004 1/K · 50 K.
    ''' </summary>
    Private Const Faktor_70C As Double = 1.2R

    Private ReadOnly Zweig As clsZweig
    Private ReadOnly _I(3) As Komplex

    ''' <summary>
    ''' Kleinster Bemessungsstrom der Schutzorgane von hier bis zur Einspeisung, 0 = keiner;
    ''' Nothing, solange die Staffelung nicht geprüft wurde.
    ''' </summary>
    Public Property Strombegrenzung_out As Double?

    Public Sub New(ByVal Zweig As clsZweig)
        Me.Zweig = Zweig
    End Sub

#Region "IStrom"
    Public ReadOnly Property Ub0 As Double Implements clsObjekt.IStrom.Ub0
        Get
            Return Zweig.Netz.Param_Ub0
        End Get
    End Property

    ''' <summary>
    ''' Zweigstrom je Leiter: 0 = N/PEN, 1 bis 3 = L1 bis L3.
    ''' </summary>
    Default Public Property I(ByVal Index As Short) As Komplex Implements clsObjekt.IStrom.I
        Get
            If _I(Index) Is Nothing Then Return New Komplex
            Return _I(Index)
        End Get
        Set(ByVal value As Komplex)
            _I(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' Spannung am Zweiganfang (Verteilung am Eingang).
    ''' </summary>
    Public ReadOnly Property U(ByVal Index As Short) As Komplex Implements clsObjekt.IStrom.U
        Get
            If Zweig.In_Verteilung Is Nothing Then Return New Komplex
            Return Zweig.In_Verteilung.U(Index)
        End Get
    End Property

    Public ReadOnly Property P(ByVal Index As Short) As Double Implements clsObjekt.IStrom.P
        Get
            Dim U_verl As Komplex = U(Index) - U(0)
            Return U_verl.Re * I(Index).Re + U_verl.Im * I(Index).Im
        End Get
    End Property

    Public ReadOnly Property Q(ByVal Index As Short) As Double Implements clsObjekt.IStrom.Q
        Get
            Dim U_verl As Komplex = U(Index) - U(0)
            Return U_verl.Im * I(Index).Re - U_verl.Re * I(Index).Im
        End Get
    End Property

    ''' <summary>
    ''' Zweigströme im Format von clsETNetz.GetIErgebnis; leer im Bearbeiten-Modus.
    ''' </summary>
    Public Function LaststromInfo() As String
        If Zweig.Netz.ButtonStatus = enmButtonStatus.Edit Then Return ""
        Return clsETNetz.GetIErgebnis(Me)
    End Function
#End Region

#Region "Impedanzen"
    ''' <summary>
    ''' Verhältnis Außenleiter- zu Rückleiterquerschnitt, z. B. 2 für "240/120".
    ''' </summary>
    Private ReadOnly Property Rueckleiterfaktor As Double
        Get
            Dim t() As String = Zweig.Leitung.Querschnitt.Split("/"c)
            If t.Length = 2 AndAlso Val(t(1)) > 0 Then Return Val(t(0)) / Val(t(1))
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' R und X je Leiter (0 = N/PEN, 1 bis 3 = L1 bis L3) aus der Leitung; parallele Leitungen
    ''' sind in Param_R/Param_X enthalten. Ohne Leitung 0.
    ''' </summary>
    Public Sub Get_Impedanzen(ByRef R() As Double, ByRef X() As Double)
        ReDim R(3)
        ReDim X(3)
        If Zweig.Leitung Is Nothing Then Return
        For i As Integer = 1 To 3
            R(i) = Zweig.Leitung.Param_R
            X(i) = Zweig.Leitung.Param_X
        Next
        R(0) = Zweig.Leitung.Param_R * Rueckleiterfaktor
        X(0) = Zweig.Leitung.Param_X
    End Sub

    ''' <summary>
    ''' Mitimpedanz eines Außenleiters der Leitung; für Mindestkurzschlussströme R bei 70 °C.
    ''' False ohne Leitung.
    ''' </summary>
    Public Function KurzschlussImpedanzen(ByRef R As Double, ByRef X As Double, ByVal auf70C As Boolean) As Boolean
        If Zweig.Leitung Is Nothing Then Return False
        R = Zweig.Leitung.Param_R * If(auf70C, Faktor_70C, 1.0R)
        X = Zweig.Leitung.Param_X
        Return True
    End Function

    ''' <summary>
    ''' Nullimpedanz der Leitung Z0 = ZL + 3 ZRück, so dass Ik1 = √3·c·Un/|2Z1+Z0| der
    ''' Schleife Außenleiter/Rückleiter entspricht. Einpolig: Rückleiter PE bzw. PEN, sonst N
    ''' bzw. PEN (False ohne N). False ohne Leitung.
    ''' </summary>
    Public Function NullsystemImpedanzen(ByRef R0 As Double, ByRef X0 As Double, ByVal auf70C As Boolean, ByVal Einpolig As Boolean) As Boolean
        Dim R, X As Double
        If Not KurzschlussImpedanzen(R, X, auf70C) Then Return False
        If Not Einpolig AndAlso Zweig.Verschaltung.Param_PEN = clsVerschaltung.enmPEN.PE Then Return False
        R0 = R * (1 + 3 * Rueckleiterfaktor)
        X0 = 4 * X
        Return True
    End Function
#End Region

#Region "Schutzorgane"
    Private Shared Function IstUeberstromSchutzorgan(ByVal o As clsObjekt) As Boolean
        Return TypeOf o Is ISchutzorgan AndAlso CType(o, ISchutzorgan).IstUeberstromSchutz
    End Function

    Public ReadOnly Property IstUeberstromschutz As Boolean
        Get
            Return Zweig.Objekte_ohne_Leitung.Any(AddressOf IstUeberstromSchutzorgan)
        End Get
    End Property

    Public ReadOnly Property AnzahlNotwendigerLeiter As Short
        Get
            Return Zweig.Verschaltung.AnzahlNotwendigerLeiter
        End Get
    End Property

    ''' <summary>
    ''' Geht die Überstromschutzorgane des Zweiges vom Ende zum Eingang durch. Strom ist der
    ''' Bemessungsstrom des zuletzt (weiter unten) gefundenen Organs, MinStrom der kleinste,
    ''' StartObjekt das unterste. Ein Organ mit kleinerem Bemessungsstrom als das darunter ist
    ''' nicht gestaffelt: Fehler_StaffelungSchutzorgane und False.
    ''' </summary>
    Public Function StaffelungSchutzorganePruefung(ByRef Strom As Double, ByRef MinStrom As Double, ByRef StartObjekt As clsObjekt) As Boolean
        For Pos As Integer = Zweig.Objekte_ohne_Leitung.Count - 1 To 0 Step -1
            Dim o As clsObjekt = Zweig.Objekte_ohne_Leitung(Pos)
            If Not IstUeberstromSchutzorgan(o) Then Continue For
            Dim In_ As Double = CType(o, ISchutzorgan).SchutzorganNennstrom
            If In_ <= 0 Then Continue For
            If StartObjekt Is Nothing Then
                StartObjekt = o
            ElseIf In_ < Strom Then
                o.AddFehler(FlagFehlerStatus.Fehler_StaffelungSchutzorgane)
                Return False
            End If
            Strom = In_
            If MinStrom <= 0 OrElse In_ < MinStrom Then MinStrom = In_
        Next
        Return True
    End Function

    ''' <summary>
    ''' Das nächste Überstromschutzorgan vor o: weiter vorn im Zweig, sonst in den Zweigen zur
    ''' Einspeisung hin.
    ''' </summary>
    Private Function VorgeschaltetesSchutzorgan(ByVal o As clsObjekt) As ISchutzorgan
        Dim z As clsZweig = Zweig
        Dim Pos As Integer = z.BezugsPosition(o) - 1
        Do While z IsNot Nothing
            For i As Integer = Pos To 1 Step -1
                If IstUeberstromSchutzorgan(z(CShort(i))) Then Return CType(z(CShort(i)), ISchutzorgan)
            Next
            Dim Eingang As clsObjekt = Nothing
            If z.In_Verteilung Is Nothing OrElse Not z.In_Verteilung.Get_ConnectionIN(Eingang) Then Exit Do
            z = TryCast(Eingang, clsZweig)
            If z IsNot Nothing Then Pos = z.Objekte_ohne_Leitung.Count
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Prüft jedes Überstromschutzorgan des Zweiges (oder nur StartObjekt) gegen das vorgeschaltete:
    ''' SelektivK1 nach Selektivitätsdatenbank, SelektivK2 nach Kennlinien (vorgeschaltetes löst
    ''' beim Ik später aus), sonst NichtSelektiv mit Fehler_Selektivitaet. False bei einem nicht
    ''' selektiven Paar.
    ''' </summary>
    Public Function SelektivitaetPruefung(ByVal DB As SelektivitaetDB, ByVal StartObjekt As clsObjekt) As Boolean
        Dim ok As Boolean = True
        For Each o As clsObjekt In Zweig.Objekte_ohne_Leitung.ToList
            If Not IstUeberstromSchutzorgan(o) OrElse (StartObjekt IsNot Nothing AndAlso o IsNot StartObjekt) Then Continue For
            Dim NSO As ISchutzorgan = CType(o, ISchutzorgan)
            Dim VSO As ISchutzorgan = VorgeschaltetesSchutzorgan(o)
            Dim Ik As Double
            NSO.SelektivitaetBezugsSchutzorgan = VSO
            If VSO Is Nothing OrElse Not SelektivitaetKurzschlussstrom(NSO, Ik) Then
                NSO.SelektivitaetStatus = enmSelektivitaetStatus.undefiniert
            ElseIf DB.Pruefen(NSO.SchutzorganCharakteristik, NSO.SchutzorganNennstrom, VSO.SchutzorganCharakteristik, VSO.SchutzorganNennstrom, Ik) Then
                NSO.SelektivitaetStatus = enmSelektivitaetStatus.SelektivK1
            ElseIf NSO.Abschaltzeit_max(Ik, True) > 0 AndAlso VSO.Abschaltzeit_min(Ik, True) > NSO.Abschaltzeit_max(Ik, True) Then
                NSO.SelektivitaetStatus = enmSelektivitaetStatus.SelektivK2
            Else
                NSO.SelektivitaetStatus = enmSelektivitaetStatus.NichtSelektiv
                o.AddFehler(FlagFehlerStatus.Fehler_Selektivitaet)
                ok = False
            End If
        Next
        Return ok
    End Function

    ''' <summary>
    ''' Größter Kurzschlussstrom am Einbauort des Schutzorgans, also an der Verteilung am
    ''' Zweigeingang; am Einspeiseknoten aus der Impedanz von Netz und Trafo. False, wenn das
    ''' Organ nicht in diesem Zweig steht oder kein Wert vorliegt.
    ''' </summary>
    Public Function SelektivitaetKurzschlussstrom(ByVal so As ISchutzorgan, ByRef Ik As Double) As Boolean
        Ik = -1
        If Zweig.BezugsPosition(CType(so, clsObjekt)) = 0 OrElse Zweig.In_Verteilung Is Nothing Then Return False
        If Zweig.In_Verteilung.IstNetzeinspeisung Then
            Dim Z As Komplex = Nothing
            Dim e As Exception = Nothing
            Dim Un As Double = Zweig.Netz.Param_Un
            If clsPruefen.TrafoImpedanz(Zweig.Netz, Z, e) AndAlso Z.Betrag > 0 Then Ik = If(Un <= 400, 1.05R, 1.1R) * Un / (Math.Sqrt(3.0R) * Z.Betrag)
        Else
            Ik = Zweig.In_Verteilung.PruefenVerteilung.Kurzschlussstrom_max
        End If
        Return Ik > 0
    End Function

    ''' <summary>
    ''' Kürzeste Abschaltzeit_max der Schutzorgane des Zweiges beim Strom Ik; FI gibt an, ob sie
    ''' von einem Fehlerstromschutzschalter (FI, FI/LS) kommt. False ohne Abschaltzeit.
    ''' </summary>
    Public Function Abschaltzeit(ByVal Ik As Double, ByRef t As Double, ByRef FI As Boolean) As Boolean
        t = -1
        FI = False
        If Ik <= 0 Then Return False
        For Each o As clsObjekt In Zweig.Objekte_ohne_Leitung
            If Not TypeOf o Is ISchutzorgan Then Continue For
            Dim ta As Double = CType(o, ISchutzorgan).Abschaltzeit_max(Ik)
            If ta > 0 AndAlso (t < 0 OrElse ta < t) Then
                t = ta
                FI = o.ClassID = enmClassID.Sicherung_FI OrElse o.ClassID = enmClassID.Sicherung_LSFI
            End If
        Next
        Return t > 0
    End Function

    ''' <summary>
    ''' Kleinster Auslösestrom (Ausloesestrom_max) der Schutzorgane des Zweiges.
    ''' </summary>
    Public Function Get_Ausloesestrom(ByRef Ia As Double) As Boolean
        Ia = -1
        For Each o As clsObjekt In Zweig.Objekte_ohne_Leitung
            Dim a As Double = -1
            If TypeOf o Is clsSicherung Then
                a = CType(o, clsSicherung).Ausloesestrom_max
            ElseIf TypeOf o Is clsMotorschutz Then
                a = CType(o, clsMotorschutz).Ausloesestrom_max
            ElseIf TypeOf o Is clsLeistungsschalter Then
                a = CType(o, clsLeistungsschalter).Ausloesestrom_max
            End If
            If a > 0 AndAlso (Ia < 0 OrElse a < Ia) Then Ia = a
        Next
        Return Ia > 0
    End Function
#End Region

#Region "Spannungsfall"
    ''' <summary>
    ''' Spannungsfall der Leitung in % aus ihrem Widerstand allein, wie im Spannungsfall-Werkzeug.
    ''' Methode 1: größter Zweigstrom aus dem Lastfluss; Methode 2: Strombegrenzung_out.
    ''' Drehstrom bezogen auf Un0, zwei Außenleiter (Hin- und Rückleiter) auf Un, ein Außenleiter
    ''' mit Rückleiter auf Un0.
    ''' </summary>
    Public Function GetSpannungsfall(ByVal Methode As Integer) As Double
        If Zweig.Leitung Is Nothing Then Return 0
        Dim Strom As Double
        If Methode = 1 Then
            For n As Short = 1 To 3
                Strom = Math.Max(Strom, I(n).Betrag)
            Next
        ElseIf Strombegrenzung_out.HasValue Then
            Strom = Strombegrenzung_out.Value
        End If
        Dim Z As Double = Zweig.Leitung.Param_R
        With Zweig.Netz
            Select Case Zweig.Verschaltung.AnzahlAussenleiter
                Case 3
                    Return 100 * Strom * Z / .Param_Un0
                Case 2
                    Return 100 * 2 * Strom * Z / .Param_Un
                Case 1
                    Return 100 * (1 + Rueckleiterfaktor) * Strom * Z / .Param_Un0
                Case Else
                    Return 0
            End Select
        End With
    End Function
#End Region

    ''' <summary>
    ''' Fehlertexte des Zweiges und seiner Objekte; ohne Fehler der Status des Zweiges.
    ''' </summary>
    Public ReadOnly Property FehlerstatusText As String
        Get
            Dim Text As String = Nothing
            For i As Short = 0 To Zweig.AnzahlObjekte
                Dim o As clsObjekt = If(i = 0, Zweig, Zweig(i))
                If o IsNot Nothing AndAlso o.Status = enmObjektStatus.Fehler Then clsTools.StringListe(Text, clsETNetz.FehlerText(o), vbCrLf)
            Next
            If Zweig.Netz.ButtonStatus <> enmButtonStatus.Pruefung OrElse String.IsNullOrEmpty(Text) Then Return Zweig.FehlerstatusText
            Return Text
        End Get
    End Property

End Class
