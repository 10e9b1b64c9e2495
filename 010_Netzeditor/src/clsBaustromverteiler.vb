' Models a construction-site distribution board as a network object that owns a cable created in
' the constructor and up to five child objects: a Verbraucher and the protective devices RCD, NH,
' LS and Leistungsschalter. Each child is held as an object reference and mirrored as an integer
' ID stored as a string parameter. Clone rewrites those IDs from the cloned children,
' ObjekteSpeichern puts the children into an ID-keyed dictionary, and ObjekteLaden resolves the
' stored IDs back to references, so the IDs must be in place before ObjekteLaden runs.
' Definedness, info-panel rows, parts-list text and the housing drawing are all derived from which
' children are present and whether each is defined. VerbraucherAnVerschaltungAnpassen reconfigures
' the consumer to fit the conductor layout of a Verschaltung.
Imports System
Imports System.Math
Imports System.Windows.Media
Imports SyviNor
Imports InstromKernel
Imports WPFKernel
Imports Verbraucher
Imports Kabel
Imports Schutz

Public Class clsBaustromverteiler
    Inherits VerteilerObjekt
    Implements clsObjekt.ILoadSave


    ''' <summary>
    ''' Keys of the child-ID parameters; each value is an integer written as text, and "0" means no
    ''' child.
    ''' </summary>
    Private Const cParam_ID_Verbraucher = "ID_Verbraucher"
    Private Const cParam_ID_RCD = "ID_RCD"
    Private Const cParam_ID_NH = "ID_NH"
    Private Const cParam_ID_LS = "ID_LS"
    Private Const cParam_ID_Leistungsschalter = "ID_Leistungsschalter"

    ''' <summary>
    ''' Fill of the housing rectangle drawn by UpdateVisualVAP; white unless set through FillColor.
    ''' </summary>
    Private _FillColor As Color = Colors.White

    Public Sub New(ByVal Netz As clsNetz)
        MyBase.New(Netz, clsDef.enmClassID.Baustromverteiler)

        ZweigPosition = 0

        ' Housing size in the distribution-board plan, as for clsZaehler; never a Reiheneinbaumodul.
        VAPBreite = 150
        VAPHoehe = 300
        SetReiheneinbaumodul(False)

        ' The cable is created through the network with an empty name and -1 as the last argument,
        ' and is configured here rather than loaded as a child.
        _Leitung = Netz.CreateObjekt(clsDef.enmClassID.Leitung, "", -1)
        _Leitung.Param_RefVAID = "B2"
        _Leitung.Param_BauartID = "NYM-J 5x"
        _Leitung.Param_Laenge = 0

        ' All five ID keys must be seeded here, because the Parameter setter's Case Else only
        ' writes keys that already exist; without the seed, Param_ID_Verbraucher could never be
        ' stored.
        Param(cParam_ID_Verbraucher) = "0"
        Param(cParam_ID_RCD) = "0"
        Param(cParam_ID_NH) = "0"
        Param(cParam_ID_LS) = "0"
        Param(cParam_ID_Leistungsschalter) = "0"

        Param(cParam_AnzeigenBez) = "False"
    End Sub


    Public Overrides Property Param_Name As String
        Get
            ' A blank or whitespace-only stored name falls back to the translated class name, so
            ' the parts list and the drawing always show some text.
            If Trim(MyBase.Param_Name) = "" Then
                Return Anwendung.Translate("Baustromverteiler")
            Else
                Return MyBase.Param_Name
            End If
        End Get
        Set(Value As String)
            MyBase.Param_Name = Value
        End Set
    End Property


    Public Overrides ReadOnly Property IstDefiniert As Boolean
        Get
            ' A present child that is not defined makes the whole board undefined. Past these
            ' checks, every present child is known to be defined.
            If Not RCD Is Nothing AndAlso Not RCD.IstDefiniert Then
                Return False
            ElseIf Not NH Is Nothing AndAlso Not NH.IstDefiniert Then
                Return False
            ElseIf Not LS Is Nothing AndAlso Not LS.IstDefiniert Then
                Return False
            ElseIf Not Leistungsschalter Is Nothing AndAlso Not Leistungsschalter.IstDefiniert Then
                Return False
            ElseIf Not Verbraucher Is Nothing AndAlso Not Verbraucher.IstDefiniert Then
                Return False
            ElseIf Verbraucher Is Nothing OrElse (Verbraucher.Param_PNenn <= 0 AndAlso Verbraucher.Param_QNenn <= 0) Then
                Return Not RCD Is Nothing AndAlso RCD.IstDefiniert OrElse Not NH Is Nothing AndAlso NH.IstDefiniert OrElse Not LS Is Nothing AndAlso LS.IstDefiniert OrElse Not Leistungsschalter Is Nothing AndAlso Leistungsschalter.IstDefiniert
            Else
                Return True
            End If
        End Get
    End Property


    Public ReadOnly Property AnzahlSchutzorgane As Integer
        Get
            ' Counts only the four protective devices, so the result ranges from 0 to 4; the
            ' Verbraucher is not counted.
            Dim i As Integer = 0
            If Not RCD Is Nothing Then i += 1
            If Not NH Is Nothing Then i += 1
            If Not LS Is Nothing Then i += 1
            If Not Leistungsschalter Is Nothing Then i += 1

            Return i
        End Get
    End Property


    Public Property FillColor As Color
        Get
            Return _FillColor
        End Get
        Set(Value As Color)
            _FillColor = Value
        End Set
    End Property

#Region "Kinder"

    ''' <summary>
    ''' The five child slots below are plain fields. Assigning a property does not update the
    ''' matching ID parameter; only Clone keeps the two in step, and ObjekteLaden reads the IDs.
    ''' </summary>
    Private _Leitung As clsLeitung
    Public ReadOnly Property Leitung As clsLeitung
        Get
            Return _Leitung
        End Get
    End Property
    Private _Verbraucher As clsVerbraucher
    Public Property Verbraucher As clsVerbraucher
        Get
            Return _Verbraucher
        End Get
        Set(Value As clsVerbraucher)
            _Verbraucher = Value
        End Set
    End Property

    Private _Leistungsschalter As clsLeistungsschalter
    Public Property Leistungsschalter As clsLeistungsschalter
        Get
            Return _Leistungsschalter
        End Get
        Set(Value As clsLeistungsschalter)
            _Leistungsschalter = Value
        End Set
    End Property
    Private _NH As clsSicherung
    Public Property NH As clsSicherung
        Get
            Return _NH
        End Get
        Set(Value As clsSicherung)
            _NH = Value
        End Set
    End Property
    Private _RCD As clsSicherung
    Public Property RCD As clsSicherung
        Get
            Return _RCD
        End Get
        Set(Value As clsSicherung)
            _RCD = Value
        End Set
    End Property
    Private _LS As clsSicherung
    Public Property LS As clsSicherung
        Get
            Return _LS
        End Get
        Set(Value As clsSicherung)
            _LS = Value
        End Set
    End Property

#End Region


    Public Overrides ReadOnly Property TypBezeichnungImAnlagenplan As String
        Get
            ' Shows the consumer's rated power only when the board is defined and has a consumer;
            ' a board defined by its devices alone shows "---".
            If IstDefiniert AndAlso Not Verbraucher Is Nothing Then
                Return clsTools.FormatEinheit(Verbraucher.Param_PNenn, "W", "", " ", "", 3, 1.0E-20, 1)
            Else
                Return "---"
            End If
        End Get
    End Property

#Region "Stückliste"

    Public Property ZweigPosition As Integer

    Public ReadOnly Property DatenStueckliste() As String
        Get
            ' The parts-list text appends the rated power only for P > 0. With no consumer, or
            ' with P <= 0, it is just the name.
            If Not Verbraucher Is Nothing AndAlso Verbraucher.Param_PNenn > 0 Then
                Return Param_Name & " " & clsTools.FormatEinheit(Verbraucher.Param_PNenn, "W", "", " ", "", 5, 1.0E-20, 1)
            Else
                Return Param_Name
            End If
        End Get
    End Property
    Public ReadOnly Property MengeStueckliste() As Double
        Get
            Return Param_AnzahlGeraete
        End Get
    End Property

#End Region


#Region "Parameter"


    Default Public Overrides Property Parameter(ByVal Name As String) As String
        Get
            Return Param(Name)
        End Get
        Set(ByVal Value As String)
            ' Only the four protective-device IDs invalidate the cached symbol, and only when the
            ' text really changes. Str(0) yields " 0", which differs from the seeded "0", so the
            ' first write of 0 still counts as a change.
            Select Case Name
                Case cParam_ID_RCD, cParam_ID_NH, cParam_ID_LS, cParam_ID_Leistungsschalter
                    If Param(Name) <> Value Then
                        Param(Name) = Value
                        ' Unschön: Nach Ändern von Parametern die Symbole zurücksetzen (werden bei Bedarf neu erzeugt)
                        SymbolVisual = Nothing
                    End If
                Case Else
                    ' Der Inhalt wird nur gesetzt, wenn er vorher schon im Dictionary Param() enthalten war.
                    ' Ansonsten kann der Check Param.ContainsKey(Name) im Getter immer True ergeben.
                    If Param.ContainsKey(Name) Then Param(Name) = Value
            End Select
        End Set
    End Property


    Public Property Param_ID_Verbraucher As Integer
        Get
            ' Str writes a leading space for non-negative numbers, and Val parses it back. For
            ' example, 12 is stored as " 12" and read back as 12. Text that Val cannot parse reads
            ' as 0.
            Return Val(Parameter(cParam_ID_Verbraucher))
        End Get
        Set(Value As Integer)
            ' This key goes through Case Else, so it is stored only because the constructor seeded
            ' it, and it never clears SymbolVisual.
            Parameter(cParam_ID_Verbraucher) = Str(Value)
        End Set
    End Property

    Public Property Param_ID_RCD As Integer
        Get
            Return Val(Parameter(cParam_ID_RCD))
        End Get
        Set(Value As Integer)
            Parameter(cParam_ID_RCD) = Str(Value)
        End Set
    End Property


    Public Property Param_ID_NH As Integer
        Get
            Return Val(Parameter(cParam_ID_NH))
        End Get
        Set(Value As Integer)
            Parameter(cParam_ID_NH) = Str(Value)
        End Set
    End Property


    Public Property Param_ID_LS As Integer
        Get
            Return Val(Parameter(cParam_ID_LS))
        End Get
        Set(Value As Integer)
            Parameter(cParam_ID_LS) = Str(Value)
        End Set
    End Property

    Public Property Param_ID_Leistungsschalter As Integer
        Get
            Return Val(Parameter(cParam_ID_Leistungsschalter))
        End Get
        Set(Value As Integer)
            Parameter(cParam_ID_Leistungsschalter) = Str(Value)
        End Set
    End Property


    ''' <summary>
    ''' Pole count and device count are fixed at 1, whatever AnzahlPole is passed to
    ''' AnzahlGeraete_max.
    ''' </summary>
    Public Overrides ReadOnly Property AnzahlPole_min As Integer
        Get
            Return 1
        End Get
    End Property
    Public Overrides ReadOnly Property AnzahlPole_max As Integer
        Get
            Return 1
        End Get
    End Property
    Public Overrides ReadOnly Property AnzahlGeraete_max(ByVal AnzahlPole As Integer) As Integer
        Get
            Return 1
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property BMKArtKuerzel As String
        Get
            ' Bezeichnung der Artklasse im BMK 
            Return "VEV"
        End Get
    End Property
    ''' <summary>
    ''' Stays False in line with SetReiheneinbaumodul(False) in the constructor.
    ''' </summary>
    Public Overrides ReadOnly Property CanChangeReiheneinbaumodul As Boolean
        Get
            Return False
        End Get
    End Property


    Public Overrides Function Clone(Optional ByVal ObjektName As String = "") As clsObjekt
        Try

            ' The base result is implicitly narrowed to this type, and any failure falls into the
            ' Catch, which reports the error and returns Nothing.
            Dim VA As clsBaustromverteiler = MyBase.Clone(ObjektName)

            ' Each child is cloned with an empty name, and its ID parameter is taken from the
            ' clone, or set to 0 when the slot is empty. This way the copy's IDs always match the
            ' references that ObjekteSpeichern will later put into the dictionary.
            If Not Verbraucher Is Nothing Then
                VA.Verbraucher = Verbraucher.Clone("")
                VA.Param_ID_Verbraucher = VA.Verbraucher.ID
            Else
                VA.Param_ID_Verbraucher = 0
            End If

            If Not RCD Is Nothing Then
                VA.RCD = RCD.Clone("")
                VA.Param_ID_RCD = VA.RCD.ID
            Else
                VA.Param_ID_RCD = 0
            End If

            If Not NH Is Nothing Then
                VA.NH = NH.Clone("")
                VA.Param_ID_NH = VA.NH.ID
            Else
                VA.Param_ID_NH = 0
            End If

            If Not Leistungsschalter Is Nothing Then
                VA.Leistungsschalter = Leistungsschalter.Clone("")
                VA.Param_ID_Leistungsschalter = VA.Leistungsschalter.ID
            Else
                VA.Param_ID_Leistungsschalter = 0
            End If

            If Not LS Is Nothing Then
                VA.LS = LS.Clone("")
                VA.Param_ID_LS = VA.LS.ID
            Else
                VA.Param_ID_LS = 0
            End If

            Return VA
        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return Nothing
        End Try
    End Function


    Public Function VerbraucherAnVerschaltungAnpassen(ByVal Verschaltung As Netzeditor.clsVerschaltung) As Boolean
        With Verschaltung
            ' Starts as True; the result becomes False only for 1 outer conductor with PE or 2
            ' outer conductors with PEN, and in those cases the consumer is left unchanged. Every
            ' other combination overwrites the consumer's VerbraucherID, SymbolID, Sternpunkt and
            ' Last settings.
            VerbraucherAnVerschaltungAnpassen = True
            If .AnzahlAussenleiter = 1 Then
                If .Param_PEN = clsVerschaltung.enmPEN.PE Then
                    ' Unmöglicher Anschluss
                    VerbraucherAnVerschaltungAnpassen = False
                Else
                    ' Verbraucher auf L-N_C-Last setzen
                    Verbraucher.Param_VerbraucherID = 1001
                    Verbraucher.Param_SymbolID = 50
                    Verbraucher.Param_Sternpunkt = True
                    Verbraucher.Param_Last = True
                End If
            ElseIf .AnzahlAussenleiter = 2 Then
                If .Param_PEN = clsVerschaltung.enmPEN.PEN Then
                    ' Unmöglicher Anschluss
                    VerbraucherAnVerschaltungAnpassen = False
                Else
                    ' Verbraucher auf L-L_C-Last setzen
                    Verbraucher.Param_VerbraucherID = 2
                    Verbraucher.Param_SymbolID = 1
                    Verbraucher.Param_Sternpunkt = False
                    Verbraucher.Param_Last = True
                End If
            Else
                ' Three or more outer conductors land here: with PE, the neutral point is switched
                ' off; with any other PEN setting, it is switched on.
                If .Param_PEN = clsVerschaltung.enmPEN.PE Then
                    ' Verbraucher auf L-L-L Motorwicklung setzen
                    Verbraucher.Param_VerbraucherID = 3
                    Verbraucher.Param_SymbolID = 2
                    Verbraucher.Param_Sternpunkt = False
                    Verbraucher.Param_Last = True
                Else
                    ' Verbraucher auf L1-L2-L3-N-C-Last setzen
                    Verbraucher.Param_VerbraucherID = 1000
                    Verbraucher.Param_SymbolID = 50
                    Verbraucher.Param_Sternpunkt = True
                    Verbraucher.Param_Last = True
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Both persistence calls hand this object to clsProjektDB and return its result unchanged.
    ''' </summary>
    Public Function Save(ByVal DB As clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Save
        Return clsProjektDB.Save(DB, Me)
    End Function
    Public Function Load(ByVal DB As clsDatabase) As Boolean Implements clsObjekt.ILoadSave.Load
        Return clsProjektDB.Load(DB, Me)
    End Function

    ''' <summary>
    ''' Dictionary.Add throws ArgumentException if an ID is already a key, so the children must have
    ''' IDs that are distinct from each other and from anything already in the dictionary.
    ''' </summary>
    Public Sub ObjekteSpeichern(dictObjekte As System.Collections.Generic.Dictionary(Of Integer, clsObjekt))
        If Not Verbraucher Is Nothing Then dictObjekte.Add(Verbraucher.ID, Verbraucher)
        If Not RCD Is Nothing Then dictObjekte.Add(RCD.ID, RCD)
        If Not NH Is Nothing Then dictObjekte.Add(NH.ID, NH)
        If Not Leistungsschalter Is Nothing Then dictObjekte.Add(Leistungsschalter.ID, Leistungsschalter)
        If Not LS Is Nothing Then dictObjekte.Add(LS.ID, LS)
    End Sub

    Public Function ObjekteLaden(dictObjekte As System.Collections.Generic.Dictionary(Of Integer, clsObjekt)) As Boolean
        Try
            Dim Objekt As clsObjekt
            ' Only IDs > 0 are looked up, and an ID missing from the dictionary leaves that slot
            ' as it was. Each child that is found gets marked as part of a construction-site
            ' distribution board.
            If Param_ID_Verbraucher > 0 AndAlso dictObjekte.TryGetValue(Param_ID_Verbraucher, Objekt) Then
                ' The assignment narrows clsObjekt to the slot's type. An object of the wrong type
                ' throws, which the Catch turns into False, and RefreshStatus is then skipped.
                Verbraucher = Objekt
                Verbraucher.Param_Baustromverteilerelement = True
            End If
            If Param_ID_RCD > 0 AndAlso dictObjekte.TryGetValue(Param_ID_RCD, Objekt) Then
                RCD = Objekt
                RCD.Param_Baustromverteilerelement = True
            End If
            If Param_ID_NH > 0 AndAlso dictObjekte.TryGetValue(Param_ID_NH, Objekt) Then
                NH = Objekt
                NH.Param_Baustromverteilerelement = True
            End If
            If Param_ID_Leistungsschalter > 0 AndAlso dictObjekte.TryGetValue(Param_ID_Leistungsschalter, Objekt) Then
                Leistungsschalter = Objekt
                Leistungsschalter.Param_Baustromverteilerelement = True
            End If
            If Param_ID_LS > 0 AndAlso dictObjekte.TryGetValue(Param_ID_LS, Objekt) Then
                LS = Objekt
                LS.Param_Baustromverteilerelement = True
            End If

            ' Runs only after every slot has been resolved, so the status reflects the complete
            ' set of children.
            Call RefreshStatus()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overrides Function GetInfo(ByVal Position As Short, ByRef ProjektInfo() As clsDef.stcInfoZeile) As Boolean
        Try
            ' Beschreibung
            MyBase.GetInfo(Position, ProjektInfo)

            Dim strP As String = ""
            Dim strQ As String = ""
            Dim strRCD As String = ""
            Dim strHauptsicherung As String = ""
            Dim strSicherung As String = ""

            ' Werte
            If Not Verbraucher Is Nothing AndAlso Verbraucher.Param_PNenn <> 0 Then
                strP = clsTools.FormatEinheit(Verbraucher.Param_PNenn, "W", "", " ", "", 5, 1.0E-20, 1)
            End If
            If Not Verbraucher Is Nothing AndAlso Verbraucher.Param_QNenn <> 0 Then
                strQ = clsTools.FormatEinheit(Verbraucher.Param_QNenn, "var", "", " ", "", 5, 1.0E-20, 1)
            End If

            SetInfoZeile(ProjektInfo(2), Anwendung.Translate("Leistung") & " P", strP)
            SetInfoZeile(ProjektInfo(3), Anwendung.Translate("Leistung") & " Q", strQ)
            SetInfoZeile(ProjektInfo(4), "", "")

            If Not RCD Is Nothing Then
                If RCD.IstDefiniert Then
                    strRCD = RCD.TypBezeichnungImAnlagenplan
                Else
                    strRCD = Anwendung.Translate("undefiniert")
                End If
            End If
            Dim strHauptsicherungsklasse As String

            ' The main-fuse row prefers NH over LS. If both are present, LS appears nowhere in the
            ' panel. If neither is present, the row keeps the Sicherung_F class label with an
            ' empty value.
            If Not NH Is Nothing Then
                If NH.IstDefiniert Then
                    strHauptsicherung = NH.TypBezeichnungImAnlagenplan
                Else
                    strHauptsicherung = Anwendung.Translate("undefiniert")
                End If
                strHauptsicherungsklasse = clsETNetz.ClassBezeichnung(clsDef.enmClassID.Sicherung_F)
            ElseIf Not LS Is Nothing Then
                If LS.IstDefiniert Then
                    strHauptsicherung = LS.TypBezeichnungImAnlagenplan
                Else
                    strHauptsicherung = Anwendung.Translate("undefiniert")
                End If
                strHauptsicherungsklasse = clsETNetz.ClassBezeichnung(clsDef.enmClassID.Sicherung_LS)
            Else
                strHauptsicherungsklasse = clsETNetz.ClassBezeichnung(clsDef.enmClassID.Sicherung_F)
            End If

            Dim strLs As String = ""
            If Not Leistungsschalter Is Nothing Then
                If Leistungsschalter.IstDefiniert Then
                    strLs = Leistungsschalter.TypBezeichnungImAnlagenplan
                Else
                    strLs = Anwendung.Translate("undefiniert")
                End If
            End If

            ' Rows 8 and 9 turn red only when the device is present but undefined; an absent
            ' device gives an empty black row.
            SetInfoZeile(ProjektInfo(8), clsETNetz.ClassBezeichnung(clsDef.enmClassID.Sicherung_FI) _
                          , strRCD, IIf(RCD Is Nothing OrElse RCD.IstDefiniert, Colors.Black, Colors.Red))

            SetInfoZeile(ProjektInfo(9), clsETNetz.ClassBezeichnung(clsDef.enmClassID.Leistungsschalter) _
                         , strLs, IIf(Leistungsschalter Is Nothing OrElse Leistungsschalter.IstDefiniert, Colors.Black, Colors.Red))
            ' Red is chosen by comparing with the translated "undefiniert" text, because this row
            ' can come from either NH or LS.
            SetInfoZeile(ProjektInfo(10), strHauptsicherungsklasse, strHauptsicherung _
                         , IIf(strHauptsicherung = Anwendung.Translate("undefiniert"), Colors.Red, Colors.Black))


            Return True
        Catch ex As Exception
            Call AppError.Message(ex, False)
            Return False
        End Try
    End Function


    Protected Overrides Sub UpdateVisualVAP(ByVal dc As System.Windows.Media.DrawingContext)
        ' Housing in FillColor with a frame inset by 3, like the body of clsZaehler.
        dc.DrawRectangle(New SolidColorBrush(FillColor), VAPPen, New Windows.Rect(0, 0, VAPBreite, VAPHoehe))
        ' The inner frame is drawn only when both sides exceed 6, so the inset width and height
        ' stay positive. For example, a 6-unit side would give an inset of 0.
        If VAPBreite > 6 AndAlso VAPHoehe > 6 Then
            dc.DrawRectangle(Nothing, VAPPenLight, New Windows.Rect(3, 3, VAPBreite - 6, VAPHoehe - 6))
        End If

        ' The name on top, then one line per built-in device with its class and type text, the
        ' load last; the equipment code at the bottom as for the other elements.
        WPFControls.Extensions.DrawTextCentered(dc, Param_Name, New Windows.Point(0, 0.05 * VAPHoehe), VAPBreite, Windows.FontWeights.Bold, 8)
        ' With the default height of 300, the name sits at y = 15 and the first device line at 35.
        ' Each present device adds 12, so five devices occupy 35 to 83, well above the BMK at 280.
        Dim y As Double = 0.05 * VAPHoehe + 20
        ' Absent slots are skipped without leaving a gap, so the lines are always packed in the
        ' order RCD, NH, LS, Leistungsschalter, Verbraucher.
        For Each Objekt As clsObjekt In New clsObjekt() {RCD, NH, LS, Leistungsschalter, Verbraucher}
            If Objekt IsNot Nothing Then
                WPFControls.Extensions.DrawTextCentered(dc, clsETNetz.ClassBezeichnung(Objekt.ClassID) & " " & Objekt.TypBezeichnungImAnlagenplan, New Windows.Point(0, y), VAPBreite, Windows.FontWeights.Normal, 7)
                y += 12
            End If
        Next

        DrawBMK(dc, VAPHoehe - 20)
    End Sub

    ''' <summary>
    ''' Returns False, and UpdateVisualSLP below draws nothing.
    ''' </summary>
    Public Overrides ReadOnly Property SLPHasVisual As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub UpdateVisualSLP(ByVal dc As System.Windows.Media.DrawingContext, ByVal info As SLPUpdateInfo)

    End Sub

End Class
