''' <summary>
''' Zweig: eine Leitung und die Geräte davor, zwischen zwei Verteilungen. Die Plätze zählen ab 1
''' vom Eingang her; der letzte Platz ist immer die Leitung, die übrigen stehen in
''' Objekte_ohne_Leitung. Die Verschaltung gilt für den ganzen Zweig.
''' </summary>
Public Class clsZweig
    Inherits clsObjekt
    Implements clsObjekt.IConnectIN
    Implements clsObjekt.IConnectOUT
    Implements clsObjekt.IVerschaltung
    Implements clsObjekt.ILoadSave

    Private _In_Verteilung As clsVerteilung
    Private _Out_Verteilung As clsVerteilung
    Private _Leitung As clsLeitung
    Private _Verschaltung As clsVerschaltung
    Private _PruefenZweig As PruefenZweig

    Private ReadOnly _Objekte As New List(Of clsObjekt)

    Public TextVisual As TextDrawingVisual

    Public Property Baustromverteiler As clsBaustromverteiler
    Public Property VerschaltungDefiniert As Boolean
    Public Property SLPIsPlanAbgang As Boolean

    Public Sub New(ByVal Netz As clsNetz)
        MyBase.New(Netz, enmClassID.Zweig)
        _Verschaltung = clsVerschaltung.CreateIN(Me, Param)
    End Sub

#Region "Objekte"
    ''' <summary>
    ''' Die Liste der Geräte ohne die Leitung selbst (Platz i = Index i - 1), leere Plätze sind
    ''' Nothing. Änderungen an der Liste ändern den Zweig.
    ''' </summary>
    Public ReadOnly Property Objekte_ohne_Leitung As List(Of clsObjekt)
        Get
            Return _Objekte
        End Get
    End Property

    Public ReadOnly Property AnzahlObjekte As Short
        Get
            Return CShort(Objekte_ohne_Leitung.Count + 1)
        End Get
    End Property

    ''' <summary>
    ''' Objekt auf Platz Index (ab 1); der letzte Platz ist die Leitung. Außerhalb: Nothing.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal Index As Short) As clsObjekt
        Get
            If Index = AnzahlObjekte Then Return _Leitung
            If Index < 1 OrElse Index > Objekte_ohne_Leitung.Count Then Return Nothing
            Return Objekte_ohne_Leitung(Index - 1)
        End Get
    End Property

    Public ReadOnly Property Objekt(ByVal Index As Short) As clsObjekt
        Get
            Return Item(Index)
        End Get
    End Property

    Public ReadOnly Property ZweigObjekt(ByVal Index As Short) As clsObjekt
        Get
            Return Item(Index)
        End Get
    End Property

    Public Property Leitung As clsLeitung
        Get
            Return _Leitung
        End Get
        Set(ByVal value As clsLeitung)
            _Leitung = value
            If value IsNot Nothing Then value.Zweig = Me
        End Set
    End Property

    ''' <summary>
    ''' Setzt o auf Platz Position (ab 1) und ersetzt, was dort stand; -1 hängt vor der Leitung an.
    ''' Eine Leitung wird immer die Leitung des Zweiges.
    ''' </summary>
    Public Sub SetObjekt(ByVal o As clsObjekt, ByVal Position As Short)
        If TypeOf o Is clsLeitung Then
            Leitung = CType(o, clsLeitung)
            Return
        End If
        If Position < 1 Then
            Objekte_ohne_Leitung.Add(o)
        Else
            Do While Objekte_ohne_Leitung.Count < Position
                Objekte_ohne_Leitung.Add(Nothing)
            Loop
            Objekte_ohne_Leitung(Position - 1) = o
        End If
        If o IsNot Nothing Then o.Zweig = Me
    End Sub

    ''' <summary>
    ''' Fügt o vor Platz Pos ein; Pos außerhalb 1 bis AnzahlObjekte - 1 hängt vor der Leitung an.
    ''' Eine Leitung ersetzt die Leitung des Zweiges.
    ''' </summary>
    Public Sub InsertObjekt(ByVal o As clsObjekt, ByVal Pos As Short)
        If TypeOf o Is clsLeitung Then
            Leitung = CType(o, clsLeitung)
        ElseIf Pos < 1 OrElse Pos > Objekte_ohne_Leitung.Count Then
            Objekte_ohne_Leitung.Add(o)
            o.Zweig = Me
        Else
            Objekte_ohne_Leitung.Insert(Pos - 1, o)
            o.Zweig = Me
        End If
    End Sub

    Public Function RemoveObjekt(ByVal o As clsObjekt) As Boolean
        If o Is Nothing Then Return False
        If o Is _Leitung Then
            _Leitung = Nothing
        ElseIf Not Objekte_ohne_Leitung.Remove(o) Then
            Return False
        End If
        o.Zweig = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Ein Zweig und Zweigelemente; eine zweite Leitung und ein zweiter Baustromverteiler sind nicht zulässig.
    ''' </summary>
    Public Function ObjektZulaessig(ByVal ClassID As enmClassID) As Boolean
        If ClassID = enmClassID.Zweig Then Return True
        If Not clsETNetz.IstZweigElement(ClassID) OrElse ClassID = enmClassID.Leitung Then Return False
        Return ClassID <> enmClassID.Baustromverteiler OrElse FindClassObjekt(ClassID) Is Nothing
    End Function

    ''' <summary>
    ''' Das erste Objekt der Klasse vom Eingang her, sonst Nothing.
    ''' </summary>
    Public Function FindClassObjekt(ByVal ClassID As enmClassID) As clsObjekt
        For i As Short = 1 To AnzahlObjekte
            If Item(i) IsNot Nothing AndAlso Item(i).ClassID = ClassID Then Return Item(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Platz (ab 1) des Objekts, 0 wenn es nicht im Zweig steht.
    ''' </summary>
    Public Function BezugsPosition(ByVal o As clsObjekt) As Short
        For i As Short = 1 To AnzahlObjekte
            If Item(i) IsNot Nothing AndAlso Item(i) Is o Then Return i
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Platz zur x-Koordinate, gezählt ab der Zweigposition in Schritten von ElementBreite100.
    ''' </summary>
    Public Function GetPosition(ByVal X As Integer) As Short
        Return CShort(Math.Floor((X - X_pos) / Anwendung.ElementBreite100) + 1)
    End Function
#End Region

#Region "Bezeichnungen"
    ''' <summary>
    ''' BMK des ersten Gerätes mit BMK vom Eingang her.
    ''' </summary>
    Public ReadOnly Property BMK As String
        Get
            For Each o As clsObjekt In Objekte_ohne_Leitung
                If TypeOf o Is VerteilerObjekt AndAlso Not String.IsNullOrEmpty(CType(o, VerteilerObjekt).BMK) Then Return CType(o, VerteilerObjekt).BMK
            Next
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Eigener Name, sonst der Name der Verteilung am Ausgang, sonst "(Unbenannt)".
    ''' </summary>
    Public ReadOnly Property ListenName As String
        Get
            Dim s As String = Param_Name
            If String.IsNullOrEmpty(Trim(s)) AndAlso _Out_Verteilung IsNot Nothing Then s = _Out_Verteilung.Param_Name
            If String.IsNullOrEmpty(Trim(s)) Then s = "(" & Anwendung.Translate("Unbenannt") & ")"
            Return s
        End Get
    End Property

    Public Overrides Sub ResetVisual()
        MyBase.ResetVisual()
        TextVisual.Reset()
    End Sub
#End Region

#Region "Verschaltung"
    Public ReadOnly Property Verschaltung As clsVerschaltung Implements clsObjekt.IVerschaltung.Verschaltung
        Get
            Return _Verschaltung
        End Get
    End Property

    Private Function Nachfolger() As List(Of clsObjekt.IVerschaltung)
        Dim liste As New List(Of clsObjekt.IVerschaltung)
        Dim o As clsObjekt = Nothing
        If _Out_Verteilung IsNot Nothing Then
            For k As Short = 1 To _Out_Verteilung.Anzahl_Out
                If _Out_Verteilung.Get_ConnectionOUT(o, k) AndAlso TypeOf o Is clsObjekt.IVerschaltung Then liste.Add(CType(o, clsObjekt.IVerschaltung))
            Next
        End If
        Return liste
    End Function

    ''' <summary>
    ''' Anzahl der Elemente an der Ausgangsverteilung, deren Verschaltung von der des Zweiges abweicht.
    ''' </summary>
    Public Function VerschaltungAenderungen() As Integer
        Return Nachfolger().Where(Function(n) Not n.Verschaltung.Equal(_Verschaltung)).Count
    End Function

    ''' <summary>
    ''' Gibt Leiter und PEN des Zweiges an die Elemente der Ausgangsverteilung weiter.
    ''' </summary>
    Public Sub VerschaltungUebernehmen()
        For Each n As clsObjekt.IVerschaltung In Nachfolger()
            n.Verschaltung.Param_Leiter = _Verschaltung.Param_Leiter
            n.Verschaltung.Param_PEN = _Verschaltung.Param_PEN
        Next
    End Sub
#End Region

#Region "IConnect"
    Public ReadOnly Property In_Verteilung As clsVerteilung
        Get
            Return _In_Verteilung
        End Get
    End Property

    Public ReadOnly Property Out_Verteilung As clsVerteilung
        Get
            Return _Out_Verteilung
        End Get
    End Property

    Public Function ConnectIN(ByVal Objekt As clsObjekt) As Boolean Implements clsObjekt.IConnectIN.ConnectIN
        If Not clsETNetz.IsValidConnection(Objekt.ClassID, ClassID) Then Return False
        _In_Verteilung = CType(Objekt, clsVerteilung)
        Return True
    End Function

    Public Function DisconnectIN(ByVal Objekt As clsObjekt) As Boolean Implements clsObjekt.IConnectIN.DisconnectIN
        If _In_Verteilung Is Nothing OrElse _In_Verteilung IsNot Objekt Then Return False
        _In_Verteilung = Nothing
        Return True
    End Function

    Public Function Get_ConnectionIN(ByRef Objekt As clsObjekt) As Boolean Implements clsObjekt.IConnectIN.Get_ConnectionIN
        Objekt = _In_Verteilung
        Return _In_Verteilung IsNot Nothing
    End Function

    Public Function Get_KlemmeIN(ByRef Klemme As Short) As Boolean Implements clsObjekt.IConnectIN.Get_KlemmeIN
        If _In_Verteilung Is Nothing Then
            Klemme = -1
            Return False
        End If
        Return _In_Verteilung.KlemmeNachObjekt(Me, Klemme)
    End Function

    Public Function Anzahl_Out() As Short Implements clsObjekt.IConnectOUT.Anzahl_Out
        Return 1
    End Function

    Public Function ConnectOUT(ByVal Objekt As clsObjekt, Optional ByVal Klemme As Short = 1) As Boolean Implements clsObjekt.IConnectOUT.ConnectOUT
        If Klemme <> 1 OrElse Not clsETNetz.IsValidConnection(ClassID, Objekt.ClassID) Then Return False
        _Out_Verteilung = CType(Objekt, clsVerteilung)
        Return True
    End Function

    Public Function DisconnectOUT(ByVal Objekt As clsObjekt) As Boolean Implements clsObjekt.IConnectOUT.DisconnectOUT
        If _Out_Verteilung Is Nothing OrElse _Out_Verteilung IsNot Objekt Then Return False
        _Out_Verteilung = Nothing
        Return True
    End Function

    Public Function Get_ConnectionOUT(ByRef Objekt As clsObjekt, Optional ByVal Klemme As Short = 1) As Boolean Implements clsObjekt.IConnectOUT.Get_ConnectionOUT
        If Klemme <> 1 Then Return False
        Objekt = _Out_Verteilung
        Return _Out_Verteilung IsNot Nothing
    End Function
#End Region

#Region "Kopieren"
    ''' <summary>
    ''' Übernimmt die Verbindungen der Quelle über die Zuordnung Quelle → Kopie. Ohne
    ''' verbindungenKopieren bleibt der Eingang offen. False, wenn eine Gegenstelle fehlt.
    ''' </summary>
    Public Function CopyConnect(ByVal oSrc As clsZweig, ByVal dictObjektZuordnung As Dictionary(Of clsObjekt, clsObjekt), Optional ByVal verbindungenKopieren As Boolean = True) As Boolean
        Dim o As clsObjekt = Nothing
        If verbindungenKopieren AndAlso oSrc._In_Verteilung IsNot Nothing Then
            If Not dictObjektZuordnung.TryGetValue(oSrc._In_Verteilung, o) Then Return False
            _In_Verteilung = CType(o, clsVerteilung)
        End If
        If oSrc._Out_Verteilung IsNot Nothing Then
            If Not dictObjektZuordnung.TryGetValue(oSrc._Out_Verteilung, o) Then Return False
            _Out_Verteilung = CType(o, clsVerteilung)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Kopie mit Parametern und Verschaltung sowie Kopien der Leitung und aller Geräte, ohne
    ''' Verbindungen.
    ''' </summary>
    Public Overrides Function Clone(Optional ObjektName As String = "") As clsObjekt
        Dim Kopie As clsZweig = CType(MyBase.Clone(ObjektName), clsZweig)
        If Kopie Is Nothing Then Return Nothing
        For i As Short = 1 To AnzahlObjekte
            If Item(i) IsNot Nothing Then Kopie.SetObjekt(Item(i).Clone(), i)
        Next
        Return Kopie
    End Function
#End Region

#Region "Prüfen"
    Public ReadOnly Property PruefenZweig As PruefenZweig
        Get
            If _PruefenZweig Is Nothing Then _PruefenZweig = New PruefenZweig(Me)
            Return _PruefenZweig
        End Get
    End Property
#End Region

#Region "ILoadSave"
    Public Function Save(ByVal DB As clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Save
        Return clsProjektDB.Save(DB, Me)
    End Function

    Public Function Load(ByVal DB As clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Load
        Return clsProjektDB.Load(DB, Me)
    End Function
#End Region

End Class
