' Base class for the elements of an electrical network drawing. Each element keeps its settings as
' strings in a keyed parameter dictionary, together with a status and error flags, selection bits
' per editor mode, a grid position and cached WPF visuals. Derived classes are reached by casting
' on ClassID to fill parts lists, calculation lists and test lists. Drawing runs through Zeichnen
' (clip check), then SymbolOptionen, then a cached or newly built visual, then the network's
' drawing layers. Any real change of status or class clears the cached visuals, so the next Draw
' rebuilds the symbol in the new colour.
Imports SyviNor
Imports InstromKernel
Imports System.Windows.Media
Imports System.Windows
Imports WPFControls.Extensions
Imports Netzeditor.clsDef
Imports Netzeditor.clsETNetz
Imports Netzeditor.clsNetzZeichnen

''' <summary>
''' Implements IParam by exposing the Param dictionary through ParameterListe and the Parameter
''' property, so all settings can be read and written by name.
''' </summary>
Public MustInherit Class clsObjekt
    Implements clsDef.IParam

    ''' <summary>
    ''' Flag values, so one object can be selected for distributor mode and print mode at the same
    ''' time; IsSelected sets and clears each bit on its own with Or and And Not.
    ''' </summary>
    <Flags()>
    Public Enum SelectionType
        Keine = 0
        Verteiler = 1
        Drucken = 2
    End Enum

    ''' <summary>
    ''' Passed unchanged from SLPVisual to the overridable UpdateVisualSLP; the base drawing does
    ''' not read it.
    ''' </summary>
    Public Class SLPUpdateInfo
        Public Property KXStart As Integer
        Public Property KXEnd As Integer
    End Class


#Region "Abstrakte Methoden implementieren"
    ''' <summary>
    ''' A bit set of SelectionType values that is read and written only through the default
    ''' IsSelected property.
    ''' </summary>
    Protected _Selected As SelectionType
    ''' <summary>
    ''' The raw status; the Status getter reports Undefiniert in its place whenever IstDefiniert is
    ''' False.
    ''' </summary>
    Protected _Status As enmObjektStatus
    ''' <summary>
    ''' Accumulated by AddFehler and reset to kein by every real change of Status.
    ''' </summary>
    Protected _FehlerStatus As FlagFehlerStatus
    Protected _ClassID As enmClassID

    Protected _Zweig As clsZweig

    ''' <summary>
    ''' Fixed at construction; supplies the button status, editor mode, print areas, plan info and
    ''' drawing layers used below.
    ''' </summary>
    Private ReadOnly oNetz As clsNetz   'Referenz auf das zugehörige Netz
#End Region

    ''' <summary>
    ''' Set by Set_Position and copied by CopyParam; ImRect tests this point, and Draw uses Y_pos as
    ''' the base of the background offset.
    ''' </summary>
    Protected X_pos As Integer
    Protected Y_pos As Integer
    Public SollPositionImZweig As Short

    ''' <summary>
    ''' Plain fields rather than Param entries, unlike the SLP position number and direction, so
    ''' CopyParam does not copy them and ParameterListe does not list them.
    ''' </summary>
    Private _SLPKoordinateX As Integer
    Private _SLPKoordinateY As Integer

    ''' <summary>
    ''' Dictionary keys; the constructor seeds each one, so the typed properties can index Param
    ''' directly without a missing-key exception.
    ''' </summary>
    Protected Const cParam_Name As String = "Name"
    Protected Const cParam_AnzeigenBez As String = "AnzeigenBez"
    Protected Const cParam_Kommentar As String = "Kommentar"
    Protected Const cParam_ImportExportId As String = "ImportExportId"
    Protected Const cParam_CadObjectId As String = "CadObjectId"
    Protected Const cParam_ArticleId As String = "ArticleID"
    Protected Const cParam_VerteilerplanID As String = "VerteilerplanID"

    Protected Const cParam_SLP_PosNr As String = "SLP_PosNr" 'Kodierung für die zugehörige Klemme in BV/UV
    Protected Const cParam_SLP_Richtung As String = "SLP_Richtung" 'Kodierung der Richtung

    ''' <summary>
    ''' All values are stored as strings, and the typed properties convert them on each access. The
    ''' Parameter setter only writes keys that already exist, so a derived class must seed its own
    ''' keys before they can be set by name.
    ''' </summary>
    Protected Param As New Dictionary(Of String, String)

    ''' <summary>
    ''' GetInfo sizes the info array to this many rows, indices 0 to 15.
    ''' </summary>
    Public Const cObjektInfoSize As Integer = 16


    ''' <summary>
    ''' ID stays -1 until assigned. VerteilerplanID "-1" means the object belongs to no distributor
    ''' plan; Draw and GetInfo check for this value.
    ''' </summary>
    Sub New(ByVal Netz As clsNetz, ByVal ClassID As enmClassID)
        _ClassID = ClassID
        oNetz = Netz
        _Selected = SelectionType.Keine
        _Zweig = Nothing
        _Id = -1


        Param(cParam_Name) = ""
        Param(cParam_VerteilerplanID) = "-1"
        Param(cParam_SLP_PosNr) = "0"
        Param(cParam_SLP_Richtung) = "0"
        Param(cParam_AnzeigenBez) = "False"
        Param(cParam_Kommentar) = ""
        Param(cParam_ImportExportId) = ""
        Param(cParam_CadObjectId) = ""
        Param(cParam_ArticleId) = ""
    End Sub

    ''' <summary>
    ''' Changing the class resets the visuals so the symbol is rebuilt for the new class; assigning
    ''' the current value returns early and keeps the cache.
    ''' </summary>
    Public Property ClassID As enmClassID
        Get
            Return _ClassID
        End Get
        Set(ByVal Value As enmClassID)
            If _ClassID = Value Then Exit Property
            ResetVisual()
            _ClassID = Value
        End Set
    End Property
    Public Overridable ReadOnly Property ClassName() As String
        Get
            Return clsETNetz.ClassIDName(_ClassID)
        End Get
    End Property

    Private _Id As Integer
    Public Property ID() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Overridable ReadOnly Property Anzahl() As Short
        Get
            Return 1
        End Get
    End Property
    ''' <summary>
    ''' Decided by runtime type, so subclasses of these three types also count.
    ''' </summary>
    Public ReadOnly Property IstUeberstromSchutzorgan() As Boolean
        Get
            Return TypeOf Me Is clsSicherung OrElse _
                    TypeOf Me Is clsMotorschutz OrElse _
                    TypeOf Me Is clsLeistungsschalter
        End Get
    End Property

    Public ReadOnly Property Netz() As clsNetz
        Get
            Return oNetz
        End Get
    End Property

    ''' <summary>
    ''' The visual clearing only runs when debug display level 2 is on and the branch really
    ''' changes. It drops the cached symbol of the old branch's cable, or of the new branch's cable
    ''' if there was no old branch, and this object's own symbol. At other levels only the reference
    ''' is stored.
    ''' </summary>
    Public Property Zweig() As clsZweig
        Get
            Return _Zweig
        End Get
        Set(ByVal Value As clsZweig)
            If Not Value Is _Zweig AndAlso Anwendung.Programm.DebugAnzeige = 2 Then
                If Not _Zweig Is Nothing AndAlso Not _Zweig.Leitung Is Nothing Then
                    _Zweig.Leitung.SymbolVisual = Nothing
                ElseIf _Zweig Is Nothing AndAlso Not Value.Leitung Is Nothing Then
                    'Zweige haben keine Visuals, also lösche die in der neuen Leitung
                    Value.Leitung.SymbolVisual = Nothing
                End If
                SymbolVisual = Nothing
            End If
            _Zweig = Value
        End Set
    End Property


    ''' <summary>
    ''' The base keeps one position and ignores Klemme.
    ''' </summary>
    Public Overridable Sub Set_Position(ByVal x As Integer, ByVal y As Integer, Optional ByVal Klemme As Short = 0)
        X_pos = x
        Y_pos = y
    End Sub
    Public Overridable Sub Get_Position(ByRef x As Integer, ByRef y As Integer, Optional ByVal Klemme As Short = 0)
        x = X_pos
        y = Y_pos
    End Sub

    ''' <summary>
    ''' Stored as text; Str puts a leading space before non-negative numbers (5 becomes " 5"), which
    ''' the implicit conversion back to Integer in the getter accepts.
    ''' </summary>
    Public Overridable Property VerteilerplanID() As Integer
        Get
            Return Param(cParam_VerteilerplanID)
        End Get
        Set(ByVal Value As Integer)
            Param(cParam_VerteilerplanID) = Str(Value)
        End Set
    End Property

    ''' <summary>
    ''' The base is always defined; an override that returns False makes Status report Undefiniert
    ''' and SymbolDrawColor pick the undefined colour.
    ''' </summary>
    Public Overridable ReadOnly Property IstDefiniert() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Setzt den Status auf den Standardstatus zurück.
    ''' Dies ist jederzeit möglich, daher muß vor einem ResetStatus geprüft werden, ob das Objekt überhaupt 
    ''' vom Netz abfragbar ist.
    ''' </summary>
    Public Sub RefreshStatus()
        ' In any other mode, for example Pruefung, a computed status and its flags are left as
        ' they are.
        If Netz.ButtonStatus = enmButtonStatus.Bearbeiten Then ResetStatus()
    End Sub
    ''' <summary>
    ''' Compares the raw field and assigns through the Status setter only on a difference, so flags
    ''' and visuals are cleared only when the status really changes.
    ''' </summary>
    Public Sub ResetStatus()
        If IstDefiniert Then
            If _Status <> enmObjektStatus.ok Then
                Status = enmObjektStatus.ok
            End If
        Else
            If _Status <> enmObjektStatus.Undefiniert Then
                Status = enmObjektStatus.Undefiniert
            End If
        End If
    End Sub
    ''' <summary>
    ''' Example: with IstDefiniert False and _Status = Fehler, the getter returns Undefiniert while
    ''' the field still holds Fehler. The setter works on the raw field, and on a change it clears
    ''' the error flags and the cached visuals before storing the new value.
    ''' </summary>
    Public Overridable Property Status() As enmObjektStatus
        Get
            If IstDefiniert Then
                Return _Status
            Else
                Return enmObjektStatus.Undefiniert
            End If
        End Get
        Set(ByVal Value As enmObjektStatus)
            If _Status <> Value Then
                _FehlerStatus = FlagFehlerStatus.kein
                ResetVisual()
                _Status = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Writes the flags directly, without touching Status or the cached visuals.
    ''' </summary>
    Public Property FehlerStatus() As FlagFehlerStatus
        Get
            Return _FehlerStatus
        End Get
        Set(ByVal Value As FlagFehlerStatus)
            If _FehlerStatus <> Value Then
                _FehlerStatus = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Outside Pruefung mode this always gives the translated "nicht geprüft". In Pruefung mode a
    ''' Fehler status gives FehlerText, and if that text is empty or the status is not Fehler it
    ''' falls back to StatusText. Any exception is reported and shown as "?".
    ''' </summary>
    Public Overridable ReadOnly Property FehlerstatusText() As String
        Get
            Try
                Dim strFehler As String = Nothing

                If Netz.ButtonStatus <> enmButtonStatus.Pruefung Then
                    Return Anwendung.Translate("nicht geprüft")
                End If

                If Status = enmObjektStatus.Fehler Then
                    strFehler = FehlerText(Me)
                End If
                If String.IsNullOrEmpty(strFehler) Then
                    Return StatusText(Me)
                Else
                    Return strFehler
                End If

            Catch ex As Exception
                AppError.Message(ex, False)
                Return "?"
            End Try
        End Get

    End Property

    Public Sub AddFehler(ByVal FehlerFlag As FlagFehlerStatus)
        ' Status must be set before the flag is ORed in: a status change clears _FehlerStatus, so
        ' the reverse order would lose the new flag on the first error. BerechnungPositiv is no
        ' fault and leaves the status as it is.
        If FehlerFlag <> FlagFehlerStatus.BerechnungPositiv Then Status = enmObjektStatus.Fehler
        ' Example: status ok plus flag A gives status Fehler and flags A; adding flag B afterwards
        ' leaves the status unchanged and gives flags A Or B.
        _FehlerStatus = _FehlerStatus Or FehlerFlag
    End Sub

    Public Function ImRect(ByVal Bereich As Rect) As Boolean
        'Fzt. noch ungenutzt, da in Rect.Contains
        'die Koordinaten auch ungleich 0 sein müssen.
        'Workaround eingebaut

        Dim pt As New Rect()
        ' The location of the empty Rect is the object's position; an area with zero width or
        ' height never contains it.
        If Not (Bereich.Width = 0 Or Bereich.Height = 0) Then
            pt.Location = New Point(X_pos, Y_pos)
            Return Bereich.Contains(pt)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Default property, so Me(mode) in Draw reads this. Bearbeiten mode always reads False;
    ''' setting it to True there throws, and setting it to False is ignored.
    ''' </summary>
    Default Public Property IsSelected(ByVal editorModus As EditorModus) As Boolean
        Get
            Select Case editorModus
                Case editorModus.Verteilung
                    Return (_Selected And SelectionType.Verteiler) <> 0
                Case editorModus.Drucken
                    Dim dbk As Druckbereich = Netz.Druckbereiche.SelectedDruckbereich
                    ' In print mode a selection only counts while a print area with nonzero width
                    ' and height is selected; then the print bit counts.
                    If (dbk Is Nothing) OrElse dbk.Rect.Width = 0 OrElse dbk.Rect.Height = 0 Then Return False
                    Return (_Selected And SelectionType.Drucken) <> 0
                Case Else
                    Return False
            End Select
        End Get
        Set(ByVal Value As Boolean)
            Select Case editorModus
                Case editorModus.Verteilung
                    If Value Then
                        _Selected = _Selected Or SelectionType.Verteiler
                    Else
                        _Selected = _Selected And Not SelectionType.Verteiler
                    End If
                Case editorModus.Drucken
                    If Value Then
                        _Selected = _Selected Or SelectionType.Drucken
                    Else
                        _Selected = _Selected And Not SelectionType.Drucken
                    End If
                Case editorModus.Bearbeiten
                    If Value Then Throw (New ArgumentException("Allgemeine Objektmarkierungen sind im Bearbeiten-Modus nicht verfügbar"))
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Objects that implement both connection interfaces count neither as branch objects nor as end
    ''' objects.
    ''' </summary>
    Public ReadOnly Property IstZweigObjekt() As Boolean
        Get
            Return Not TypeOf Me Is clsObjekt.IConnectIN AndAlso Not TypeOf Me Is clsObjekt.IConnectOUT
        End Get
    End Property

    Public ReadOnly Property IstEndObjekt() As Boolean
        Get
            Return TypeOf Me Is clsObjekt.IConnectIN AndAlso Not TypeOf Me Is clsObjekt.IConnectOUT
        End Get
    End Property


    ''' <summary>
    ''' True when no symbol is cached. A clsVerteilung with a cached symbol is redrawn only when its
    ''' outgoing object at ParamBezugsposition implements IVerschaltung and has no visual yet; every
    ''' other class with a cached symbol returns False.
    ''' </summary>
    Public ReadOnly Property Neuzeichnen() As Boolean
        Get
            If SymbolVisual Is Nothing Then
                Return True
            ElseIf TypeOf Me Is clsVerteilung Then
                'Verteiler neu zeichnen, wenn der Ausgehende Zweig ein IVerschaltung implementiert und 
                'noch kein Visual hat.
                Dim oObjekt As clsObjekt = Nothing
                If DirectCast(Me, clsVerteilung).Get_ConnectionOUT(oObjekt, ParamBezugsposition) AndAlso TypeOf oObjekt Is IVerschaltung Then
                    Return oObjekt.SymbolVisual Is Nothing
                Else
                    'noch keine Verschaltung -> noch nicht zeichnen
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Casts Me to the class chosen by ClassID, so ClassID must match the runtime type; a mismatch
    ''' throws, which the Catch reports and turns into False. A quantity of 0, including every
    ''' unlisted class, clears Text and returns False. Line breaks are then removed: "Kabel-" CRLF
    ''' "leitung" becomes "Kabelleitung", and a plain CRLF is dropped without inserting a space.
    ''' </summary>
    Public Function StuecklisteDaten_mit_Menge(ByRef Text As String, ByRef Daten As String, ByRef Menge As Double) As Boolean
        Try
            Text = clsETNetz.ClassIDName(ClassID)
            Select Case ClassID
                Case enmClassID.Leitung
                    Dim oLeitung As clsLeitung = Me
                    Daten = oLeitung.DatenStueckliste
                    Menge = oLeitung.MengeStueckliste

                Case enmClassID.Sicherung_F,
                     enmClassID.Sicherung_HAK,
                     enmClassID.Sicherung_FI,
                     enmClassID.Sicherung_LS,
                     enmClassID.Sicherung_FLT,
                     enmClassID.Sicherung_SHLS,
                     enmClassID.Sicherung_LSFI
                    Dim oSicherung As clsSicherung = Me
                    Daten = oSicherung.DatenStueckliste
                    Menge = oSicherung.MengeStueckliste

                Case enmClassID.Baustromverteiler
                    Dim oBSV As clsBaustromverteiler = Me
                    Daten = oBSV.DatenStueckliste
                    Menge = oBSV.MengeStueckliste

                Case enmClassID.Klemme
                    Dim oKlemme As clsKlemme = Me
                    Daten = oKlemme.DatenStueckliste
                    Menge = oKlemme.MengeStueckliste

                Case enmClassID.Kommentar
                    Dim oKommentar As clsKommentar = Me
                    Daten = oKommentar.DatenStueckliste
                    Menge = oKommentar.MengeStueckliste

                Case enmClassID.Motorschutz
                    Dim oMotorschutz As clsMotorschutz = Me
                    Daten = oMotorschutz.DatenStueckliste
                    Menge = oMotorschutz.MengeStueckliste

                Case enmClassID.Zaehler
                    Dim oZaehler As clsZaehler = Me
                    Daten = oZaehler.DatenStueckliste
                    Menge = oZaehler.MengeStueckliste

                Case enmClassID.Leistungsschalter
                    Dim oLSS As clsLeistungsschalter = Me
                    Daten = oLSS.DatenStueckliste
                    Menge = oLSS.MengeStueckliste

                Case Else
                    Menge = 0
                    Daten = ""
            End Select
            If Menge = 0 Then
                Text = ""
                Return False
            End If


            Daten = Replace(Daten, "-" & vbCrLf, "")
            Daten = Replace(Daten, vbCrLf, "")

            If TypeOf Me Is VerteilerObjekt Then
                Dim o As VerteilerObjekt = Me

                ' Example: a device that allows more than one pole and has Param_AnzahlPole = 3
                ' gets " (3-polig)" appended; a pole count of 0 appends nothing.
                If o.AnzahlGeraete_max(o.AnzahlPole_min) > 1 OrElse o.AnzahlPole_max > 1 Then
                    If o.Param_AnzahlPole > 0 Then Daten &= " (" & DirectCast(Me, VerteilerObjekt).Param_AnzahlPole.ToString & "-polig)"
                End If
            End If

            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Unlike StuecklisteDaten_mit_Menge this gives no quantity, uses the cable text without
    ''' quantity, and also covers Verbraucher and Schalter_Normal. Empty data is rejected only for
    ''' objects that are not VerteilerObjekt, so a distributor device with no text still returns
    ''' True.
    ''' </summary>
    Public Function VerteilerKomponentenlisteDaten(ByRef Text As String, ByRef Daten As String) As Boolean
        Try
            Text = clsETNetz.ClassIDName(ClassID)
            Select Case ClassID
                Case enmClassID.Leitung
                    Dim oLeitung As clsLeitung = Me
                    Daten = oLeitung.DatenStueckliste_min_Menge
                Case enmClassID.Sicherung_F,
                     enmClassID.Sicherung_HAK,
                     enmClassID.Sicherung_FI,
                     enmClassID.Sicherung_LS,
                     enmClassID.Sicherung_FLT,
                     enmClassID.Sicherung_SHLS,
                     enmClassID.Sicherung_LSFI
                    Dim oSicherung As clsSicherung = Me
                    Daten = oSicherung.DatenStueckliste

                Case enmClassID.Baustromverteiler
                    Dim oBaustromverteiler As clsBaustromverteiler = Me
                    Daten = oBaustromverteiler.DatenStueckliste

                Case enmClassID.Klemme
                    Dim oKlemme As clsKlemme = Me
                    Daten = oKlemme.DatenStueckliste

                Case enmClassID.Kommentar
                    Dim oKommentar As clsKommentar = Me
                    Daten = oKommentar.DatenStueckliste

                Case enmClassID.Motorschutz
                    Dim oMotorschutz As clsMotorschutz = Me
                    Daten = oMotorschutz.DatenStueckliste

                Case enmClassID.Leistungsschalter
                    Dim oLSS As clsLeistungsschalter = Me
                    Daten = oLSS.DatenStueckliste

                Case enmClassID.Zaehler
                    Dim oZaehler As clsZaehler = Me
                    Daten = oZaehler.DatenStueckliste

                Case enmClassID.Verbraucher
                    Dim oVerbraucher As clsVerbraucher = Me
                    Daten = oVerbraucher.DatenStueckliste

                Case enmClassID.Schalter_Normal
                    Dim oSchalter As clsSchalter = Me
                    Daten = oSchalter.DatenStueckliste

                Case Else
                    Daten = ""
            End Select

            If String.IsNullOrEmpty(Daten) AndAlso Not TypeOf Me Is VerteilerObjekt Then
                Text = ""
                Return False
            End If

            Daten = Replace(Daten, "-" & vbCrLf, "")
            Daten = Replace(Daten, vbCrLf, "")
            ' Replace passes an empty input on as Nothing, so Daten is normalised here before
            ' Length is read below.
            If Daten Is Nothing Then Daten = ""

            If TypeOf Me Is VerteilerObjekt Then
                Dim o As VerteilerObjekt = Me
                If (o.AnzahlGeraete_max(o.AnzahlPole_min) > 1 OrElse o.AnzahlPole_max > 1) AndAlso o.Param_AnzahlPole > 0 Then
                    ' Parentheses are used only when text precedes: "X" becomes "X (3-polig)",
                    ' while empty data becomes "3-polig".
                    Dim erstklammerauf As Boolean = Daten.Length > 0
                    If erstklammerauf Then Daten &= " ("
                    Daten &= DirectCast(Me, VerteilerObjekt).Param_AnzahlPole.ToString & "-polig"
                    If erstklammerauf Then Daten &= ")"
                End If
            End If

            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' For a distribution node, an empty name (Param_Name already falls back to the import id) is
    ''' replaced by the name of its incoming clsZweig. Any other object returns its branch's name
    ''' whenever it has a branch. Otherwise the object's own name is returned.
    ''' </summary>
    Public Function KlemmeZweigName() As String
        Dim oZweig As clsObjekt = Nothing

        If ClassID = enmClassID.Verteilung Then
            'Abfrage auf das Kabel ins Verteilerblatt
            If String.IsNullOrEmpty(Param_Name) AndAlso DirectCast(Me, clsVerteilung).Get_ConnectionIN(oZweig) AndAlso TypeOf oZweig Is clsZweig Then
                'wenn ins Verteilerblatt kein Kabel zeigt, nimm den Verteiler als Zweig
                Return oZweig.Param_Name
            End If
        Else
            If Not Zweig Is Nothing Then
                Return Zweig.Param_Name
            End If
        End If
        Return Param_Name
    End Function

    ''' <summary>
    ''' The caller must supply an array with at least 14 elements. Columns 4 to 6 hold the magnitude
    ''' of I(n) - I(0) for n = 1 to 3, column 7 the magnitude of I(0), columns 8 to 10 the formatted
    ''' I(1) to I(3), column 11 I(0), and columns 12 and 13 the sums of P and Q over indices 1 to 3.
    ''' A missing IStrom implementation throws on the cast and returns False.
    ''' </summary>
    Public Function ListeBerechnungDaten(ByRef Spalte() As String) As Boolean
        Try
            If ClassID = enmClassID.Verteilung OrElse
              ClassID = enmClassID.Verbraucher Then
                Dim OE As IStrom = Me
                Dim I As Komplex
                Dim Pos As Short
                Dim strZaehler As String = ""

                If ClassID = enmClassID.Verteilung Then
                    Spalte(2) = Anwendung.Translate("Knoten")
                    Spalte(3) = KlemmeZweigName()
                ElseIf ClassID = enmClassID.Verbraucher Then
                    Spalte(2) = Anwendung.Translate("Verbraucher")
                    ' Example: 4 devices named M1 give "4x M1".
                    Spalte(3) = CType(Me, clsVerbraucher).Param_AnzahlGeraete & "x " & KlemmeZweigName()
                End If

                For Pos = 1 To 3
                    I = OE.I(Pos) - OE.I(0)
                    Spalte(3 + Pos) = Format(I.Betrag, "0.0")
                Next

                Spalte(7) = Format(OE.I(0).Betrag, "0.0")
                For Pos = 0 To 3
                    If Pos = 0 Then
                        Spalte(11) = Format(OE.I(0), "0.000")
                    Else
                        Spalte(7 + Pos) = Format(OE.I(Pos), "0.000")
                    End If
                Next
                Spalte(12) = Format(OE.P(1) + OE.P(2) + OE.P(3), "0.0")
                Spalte(13) = Format(OE.Q(1) + OE.Q(2) + OE.Q(3), "0.0")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Columns 3 to 5 are fixed; the tail shifts with the network system. TT puts the trip current
    ''' in column 6 and the branch flags in column 7. TN puts the minimum short-circuit current in
    ''' 6, the cut-off time in 7 and the flags in 8. Any other system writes the flags to column 6.
    ''' A value of -1 means none and is shown empty. Other classes fall through and return the
    ''' Boolean default, False.
    ''' </summary>
    Public Function ListePruefungsDaten(ByRef Spalte() As String) As Boolean
        Try
            If ClassID = enmClassID.Verteilung Then
                Dim o As clsVerteilung = Me
                Spalte(3) = KlemmeZweigName
                If o.PruefenVerteilung.SpannungsfallValid Then
                    Spalte(4) = Format(o.PruefenVerteilung.Spannungsfall, "0.00")
                Else
                    Spalte(4) = ""
                End If
                If o.PruefenVerteilung.Strombegrenzung = -1 Then Spalte(5) = "" Else Spalte(5) = clsTools.FormatEinheit(o.PruefenVerteilung.Strombegrenzung, "A", "", " ", "", 3, 0.00000000000000000001, 1)
                Dim pos As Integer = 6
                If Netz.Param_NetzSystem = "TT" Then
                    'TT-System
                    pos = 7
                    Spalte(6) = clsETNetz.FormatAusloesestrom(o.PruefenVerteilung.Ausloesestrom_min)
                ElseIf Netz.Param_NetzSystem = "TN" Then
                    'TN-System
                    If o.PruefenVerteilung.Kurzschlussstrom_min = -1 Then
                        Spalte(6) = ""
                    Else
                        Spalte(6) = clsTools.FormatEinheit(o.PruefenVerteilung.Kurzschlussstrom_min, "A", "", " ", "", 3, 0.00000000000000000001, 1)
                    End If
                    Spalte(7) = clsETNetz.FormatAbschaltzeit(o.PruefenVerteilung.Abschaltzeit)
                    pos = 8
                End If
                Dim OE As clsObjekt = Nothing
                If o.Get_ConnectionIN(OE) AndAlso TypeOf OE Is clsZweig Then
                    ' Writes the numeric value of the incoming branch's error flags into the first
                    ' free column.
                    Spalte(pos) = CInt(CType(OE, clsZweig).FehlerStatus)
                End If

                Return True
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' A read can return the import id when no name is stored; the setter compares against the
    ''' stored name, not that fallback.
    ''' </summary>
    Public Overridable Property Param_Name() As String
        Get
            If String.IsNullOrEmpty(Param(cParam_Name)) Then Return Param(cParam_ImportExportId)
            Return Param(cParam_Name)
        End Get
        Set(ByVal Value As String)
            If Value <> Param(cParam_Name) Then Param(cParam_Name) = Value
        End Set
    End Property

    Public Property Param_ImportExportId() As String
        Get
            Return Param(cParam_ImportExportId)
        End Get
        Set(ByVal Value As String)
            If Value <> Param(cParam_ImportExportId) Then Param(cParam_ImportExportId) = Value
        End Set
    End Property


    Public Property Param_CadObjectId() As String
        Get
            Return Param(cParam_CadObjectId)
        End Get
        Set(ByVal Value As String)
            If Value <> Param(cParam_CadObjectId) Then Param(cParam_CadObjectId) = Value
        End Set
    End Property

    Public Property Param_ArticleId() As String
        Get
            Return Param(cParam_ArticleId)
        End Get
        Set(ByVal Value As String)
            If Value <> Param(cParam_ArticleId) Then Param(cParam_ArticleId) = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as the text "True" or "False" and converted implicitly in both directions.
    ''' </summary>
    Public Property Param_AnzeigenBez() As Boolean
        Get
            Return Param(cParam_AnzeigenBez)
        End Get
        Set(ByVal Value As Boolean)
            If Value <> Param(cParam_AnzeigenBez) Then Param(cParam_AnzeigenBez) = Value
        End Set
    End Property

    Public Property Param_Kommentar() As String
        Get
            Return Param(cParam_Kommentar)
        End Get
        Set(ByVal Value As String)
            If Value <> Param(cParam_Kommentar) Then Param(cParam_Kommentar) = Value
        End Set
    End Property

    ''' <summary>
    ''' Display name: with no stored name this gives the class designation, not the import id
    ''' fallback. Setting exactly that designation stores an empty name, so with designation "X",
    ''' setting "X" stores "" and reading gives "X" again.
    ''' </summary>
    Public Overridable Property Param_Name2() As String
        Get
            If String.IsNullOrEmpty(Param(cParam_Name)) Then Return clsETNetz.ClassBezeichnung(ClassID)
            Return Param_Name
        End Get
        Set(ByVal value As String)
            If value = clsETNetz.ClassBezeichnung(ClassID) Then
                Param_Name = ""
            Else
                Param_Name = value
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property TypBezeichnungImAnlagenplan() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Copies only between objects of the same ClassID. Keys that only the source has are added,
    ''' because the Dictionary indexer inserts them. VerteilerplanID is filtered out by
    ''' canCopyParameter, so the copy belongs to no plan. A False result makes Clone skip
    ''' RefreshStatus.
    ''' </summary>
    Private Function CopyParam(ByVal oSrc As clsObjekt) As Boolean
        If oSrc.ClassID = ClassID Then
            For Each lKeyValue As KeyValuePair(Of String, String) In oSrc.Param
                If canCopyParameter(lKeyValue.Key) Then
                    Param(lKeyValue.Key) = lKeyValue.Value
                End If
            Next
            X_pos = oSrc.X_pos
            Y_pos = oSrc.Y_pos
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The new object comes from Netz.CreateObjekt with ID -1; the private CopyParam can be called
    ''' on it because it has the same class. Any exception is reported and yields Nothing.
    ''' </summary>
    Public Overridable Function Clone(Optional ObjektName As String = "") As clsObjekt
        Try
            Clone = Netz.CreateObjekt(Me.ClassID, ObjektName, -1)

            'alle Parameter kopieren
            If Clone.CopyParam(Me) Then Clone.RefreshStatus()
        Catch ex As Exception
            AppError.Message(ex, False)
            Clone = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A snapshot of the keys in the dictionary's order; later changes to Param do not affect the
    ''' returned list.
    ''' </summary>
    Public Overridable ReadOnly Property ParameterListe As List(Of String) Implements clsDef.IParam.ParameterListe
        Get
            Dim result As New List(Of String)()

            For Each de As KeyValuePair(Of String, String) In Param
                result.Add(de.Key)
            Next
            Return result
        End Get
    End Property


    ''' <summary>
    ''' The base always reports terminal 0 and discards writes; Neuzeichnen uses this value as the
    ''' outgoing terminal of a distribution node.
    ''' </summary>
    Public Overridable Property ParamBezugsposition As Short Implements clsDef.IParam.ParamBezugsposition
        Get
            Return 0
        End Get
        Set(value As Short)
        End Set
    End Property


    ''' <summary>
    ''' Reading an unknown name throws KeyNotFoundException, while writing one is silently ignored.
    ''' </summary>
    Public Overridable Property Parameter(ByVal Name As String) As String Implements clsDef.IParam.Parameter
        Get
            Return Param(Name)
        End Get
        Set(ByVal Value As String)
            If Param.ContainsKey(Name) Then Param(Name) = Value
        End Set
    End Property

    ''' <summary>
    ''' Override hook for CopyParam; the base excludes only the plan membership.
    ''' </summary>
    Protected Overridable Function canCopyParameter(name As String) As Boolean
        Select Case name
            Case cParam_VerteilerplanID
                Return False
            Case Else
                Return True
        End Select
    End Function


    ''' <summary>
    ''' The cached symbol; Nothing makes Draw build a new one. It is cleared by ResetVisual and by
    ''' the Zweig setter at debug level 2.
    ''' </summary>
    Public SymbolVisual As DrawingVisual

    ''' <summary>
    ''' A Structure, so Reset works in place only when called on the field itself, as ResetVisual
    ''' does; a copy in a local variable would be reset on its own.
    ''' </summary>
    Public Structure TextDrawingVisual
        Public Visual As DrawingVisual
        Public Text As String
        Public Sub Reset()
            Visual = Nothing
            Text = Nothing
        End Sub
    End Structure
    Public TextVisualTypBezeichnungImAnlagenplan As TextDrawingVisual
    Public TextVisualBezeichnungImAnlagenplan As TextDrawingVisual

    ''' <summary>
    ''' Plan backgrounds cached per vertical offset: Khaki for a selected plan and Gainsboro for an
    ''' unselected one. They are built in pairs, so both dictionaries always hold the same keys, and
    ''' ResetVisual does not clear them.
    ''' </summary>
    Private _VisualsVerteilerAktiv As New Dictionary(Of Integer, DrawingVisual)
    Private _VisualsVerteilerInaktiv As New Dictionary(Of Integer, DrawingVisual)

    ''' <summary>
    ''' The base leaves the plan background caches and any per-position symbols of distribution
    ''' nodes untouched.
    ''' </summary>
    Public Overridable Sub ResetVisual()
        SymbolVisual = Nothing
        TextVisualBezeichnungImAnlagenplan.Reset()
        TextVisualTypBezeichnungImAnlagenplan.Reset()
    End Sub
    Protected Overridable ReadOnly Property SymbolDrawColor() As System.Windows.Media.Color
        Get
            Select Case Status
                Case enmObjektStatus.Undefiniert
                    Return Color_UndefinedSymbol
                Case enmObjektStatus.ok
                    Return Color_Default
                Case enmObjektStatus.Fehler
                    Return Color_ErrorSymbol
                Case Else
                    Return Color_Default
            End Select
        End Get
    End Property

    Protected Overridable ReadOnly Property SymbolText() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Only in print output with a print rectangle of positive height is the element checked: a
    ''' square of side ElementBreite100 at (x0, y0) must lie wholly inside the rectangle, or nothing
    ''' is drawn. In every other case drawing is allowed.
    ''' </summary>
    Public Shared Function Zeichnen(ByVal x0 As Integer, ByVal y0 As Integer) As Boolean
        If AusgabeOptionen.Typ = enmAusgabeTyp.Print AndAlso AusgabeOptionen.PrintRectangle.Height > 0 Then 'vgl. PageHeight in PageInfo
            Dim r As Rect

            r.Width = InstromKernel.Anwendung.ElementBreite100
            r.Height = InstromKernel.Anwendung.ElementBreite100
            r.Location = New Point(x0, y0)
            If Not AusgabeOptionen.PrintRectangle.Contains(r) Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills the shared SymbolOptionen, then either builds a fresh symbol for print output or uses
    ''' the cached one (per position for a distribution node, otherwise SymbolVisual). It then adds
    ''' the plan background, the symbol and, when selected, a selection rectangle. The result is
    ''' whether the network accepted the symbol visual; any exception is reported with the ID and
    ''' gives False.
    ''' </summary>
    Public Function Draw(ByVal X0 As Integer, ByVal Y0 As Integer,
                         Optional ByVal Position As Short = -1,
                         Optional ByVal SymbolID As Short = 0) As Boolean
        Try
            If Not Zeichnen(X0, Y0) Then Return False

            Dim ao As stcAusgabeOptionen = AusgabeOptionen
            Dim v As DrawingVisual

            With SymbolOptionen
                .ClassID = ClassID
                .Objekt = Me
                .SymbolID = SymbolID
                .Text = SymbolText
                .Anzahl = Anzahl
                ' A positive Position selects an outgoing terminal of a distribution node, and the
                ' connected object is cast to IVerschaltung to get its wiring; any other case
                ' clears the wiring.
                If TypeOf Me Is clsVerteilung AndAlso Position > 0 Then 'nicht in der SLP
                    Dim ZweigOUT As clsObjekt = Nothing
                    If CType(Me, clsVerteilung).Get_ConnectionOUT(ZweigOUT, Position) Then
                        .Verschaltung = CType(ZweigOUT, IVerschaltung).Verschaltung
                    End If
                Else
                    .Verschaltung = Nothing
                End If
                .SymbolDrawColor = SymbolDrawColor
            End With

            If Anwendung.Programm.DebugAnzeige > 0 Then clsSymbole.SymbolObjekt = Me


            ' Overall output registers the element in the network's object raster; branches are
            ' not registered.
            If ao.Typ = enmAusgabeTyp.Gesamt And Not TypeOf Me Is clsZweig Then
                oNetz.NetzBefehle.AddObjektRaster(X0, Y0, Me, Position)
            End If

            ' Print output builds a new symbol each time, caches nothing and adds no background or
            ' selection.
            If ao.Druckausgabe Then
                v = clsSymbole.Symbol(SymbolOptionen)
                Return oNetz.NetzZeichnen.AddNetVisual(X0, Y0, v, ID)
            Else
                If TypeOf Me Is clsVerteilung Then
                    'Symbol Visual
                    v = CType(Me, clsVerteilung).GetSymbolVisual(Position)
                    If v Is Nothing Then
                        v = clsSymbole.Symbol(SymbolOptionen)
                        CType(Me, clsVerteilung).SetSymbolVisual(Position, v)
                    End If
                Else
                    v = SymbolVisual    'Bereits definierte Symbole(Pfeile...) sind objektbezogen
                    If v Is Nothing Then
                        v = clsSymbole.Symbol(SymbolOptionen)
                        SymbolVisual = v
                    End If
                End If

                If v Is Nothing Then Return False
                ' Example: a distribution node at Y_pos 10 drawn at Y0 13 uses key 3, so each
                ' drawn row gets its own background; every other object uses key 0.
                Dim relverteilerbase As Integer = 0 'relative position eines zu zeichnenden Visuals zum Verteilerplan
                If TypeOf Me Is clsVerteilung Then relverteilerbase = Y0 - Y_pos

                If Not _VisualsVerteilerAktiv.ContainsKey(relverteilerbase) Then
                    _VisualsVerteilerAktiv(relverteilerbase) = clsSymbole.DrawVerteilerplanBackground(Brushes.Khaki)
                    _VisualsVerteilerInaktiv(relverteilerbase) = clsSymbole.DrawVerteilerplanBackground(Brushes.Gainsboro)
                End If

                ' A background is drawn only when plan drawing is on, the object belongs to a
                ' plan, a provider is set and it returns info for that plan.
                If ao.DrawVerteilerplaene AndAlso VerteilerplanID <> -1 AndAlso Not oNetz.VerteilerplanInfoProvider Is Nothing Then
                    Dim vpi As clsNetz.VerteilerplanInfo = oNetz.VerteilerplanInfoProvider(VerteilerplanID)
                    If Not vpi Is Nothing Then
                        Dim vverteiler As DrawingVisual = Nothing
                        If vpi.IsSelected Then
                            vverteiler = _VisualsVerteilerAktiv(relverteilerbase)
                        Else
                            vverteiler = _VisualsVerteilerInaktiv(relverteilerbase)
                        End If
                        oNetz.NetzZeichnen.AddBackgroundVisual(X0, Y0, vverteiler, VerteilerplanID)
                    End If
                End If

                Dim ret As Boolean = oNetz.NetzZeichnen.AddNetVisual(X0, Y0, v, ID)
                ' Me(...) reads IsSelected for the current mode; a print selection is not drawn
                ' here, and edit mode never counts as selected. The rectangle covers one 100 by
                ' 100 cell.
                If Me(oNetz.EditorModus) And Not oNetz.EditorModus = EditorModus.Drucken Then
                    'Select Visual
                    Dim vSelect As DrawingVisual = clsSymbole.DrawAuswahlRechteck(oNetz.EditorModus, True, New Rect(0, 0, 100, 100))
                    oNetz.NetzZeichnen.AddSelectionVisual(X0, Y0, vSelect)
                End If
                Return ret
            End If


        Catch ex As Exception
            AppError.Message(ex, "ObjektId = " & ID, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shared hook used by Edit; while it is unset, Edit returns False.
    ''' </summary>
    Public Shared EditObjectProvider As EditObjectDelegate

    Public Delegate Function EditObjectDelegate(o As clsObjekt, wndOwner As Window) As Boolean


    ''' <summary>
    ''' Replaces an array that is missing or of the wrong length with 16 rows. Row 0 shows the class
    ''' and the branch name or own name, row 1 the element name when there is a branch, and row 6
    ''' the status (red unless ok). Row 14 shows the plan and row 15 the comment when present; all
    ''' other rows are blank.
    ''' </summary>
    Public Overridable Function GetInfo(ByVal Klemme As Short, ByRef Objektinfos() As stcInfoZeile) As Boolean
        Try
            If Objektinfos Is Nothing OrElse Objektinfos.Length <> cObjektInfoSize Then
                ReDim Objektinfos(cObjektInfoSize - 1)
            End If
            With Objektinfos(0)
                SetInfoZeile(Objektinfos(0), clsETNetz.ClassIDInfoName(ClassID), If(_Zweig Is Nothing, Param_Name, _Zweig.Param_Name))
            End With


            If Zweig Is Nothing Then
                SetInfoZeile(Objektinfos(1), "", "")
            Else
                SetInfoZeile(Objektinfos(1), Anwendung.Translate("Element"), Param_Name2)
            End If
            SetInfoZeile(Objektinfos(2), "", "")

            SetInfoZeile(Objektinfos(3), "", "")
            SetInfoZeile(Objektinfos(4), "", "")
            SetInfoZeile(Objektinfos(5), "", "")
            SetInfoZeile(Objektinfos(6), Anwendung.Translate("Status"), StatusText(Me), If(Status = enmObjektStatus.ok, Colors.Black, Colors.Red))
            For pos As Integer = 7 To 15
                SetInfoZeile(Objektinfos(pos), "", "")
            Next
            If VerteilerplanID <> -1 AndAlso Not Netz.VerteilerplanInfoProvider Is Nothing Then
                Dim vpi As clsNetz.VerteilerplanInfo = Netz.VerteilerplanInfoProvider(VerteilerplanID)
                If Not vpi Is Nothing Then
                    SetInfoZeile(Objektinfos(14), Anwendung.Translate("Verteilerplan"), vpi.Name)
                End If
            End If
            If Not String.IsNullOrEmpty(Param_Kommentar) Then
                SetInfoZeile(Objektinfos(15), Anwendung.Translate(cParam_Kommentar), Param_Kommentar)
            End If
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Nothing becomes an empty value; this overload always uses black.
    ''' </summary>
    Protected Sub SetInfoZeile(ByRef InfoZeile As stcInfoZeile,
                               ByVal Name As String,
                               ByVal Wert As String)
        With InfoZeile
            .Name = Name
            .Wert = If(Wert Is Nothing, "", Wert)
            .Farbe = Colors.Black
        End With
    End Sub
    Protected Sub SetInfoZeile(ByRef InfoZeile As stcInfoZeile,
                               ByVal Name As String,
                               ByVal Wert As String,
                               ByVal Farbe As System.Windows.Media.Color)
        With InfoZeile
            .Name = Name
            .Wert = If(Wert Is Nothing, "", Wert)
            .Farbe = Farbe
        End With
    End Sub

    Public Overridable Function Edit(ByVal owner As Window) As Boolean
        If Not EditObjectProvider Is Nothing Then
            Return EditObjectProvider(Me, owner)
        Else
            Return False
        End If
    End Function

    Public Interface ILoadSave
        Function Save(ByVal DB As clsDatabase) As Boolean
        Function Load(ByVal DB As clsDatabase) As Boolean
    End Interface

    ''' <summary>
    ''' One incoming connection per object; implementing it, together with IConnectOUT, decides
    ''' IstZweigObjekt and IstEndObjekt.
    ''' </summary>
    Public Interface IConnectIN
        Function ConnectIN(ByVal Objekt As clsObjekt) As Boolean
        Function DisconnectIN(ByVal Objekt As clsObjekt) As Boolean
        Function Get_ConnectionIN(ByRef Objekt As clsObjekt) As Boolean
        Function Get_KlemmeIN(ByRef Klemme As Short) As Boolean
    End Interface
    ''' <summary>
    ''' Outgoing connections are numbered terminals, with terminal 1 as the default.
    ''' </summary>
    Public Interface IConnectOUT
        Function Anzahl_Out() As Short
        Function ConnectOUT(ByVal Objekt As clsObjekt, Optional ByVal Klemme As Short = 1) As Boolean
        Function DisconnectOUT(ByVal Objekt As clsObjekt) As Boolean
        Function Get_ConnectionOUT(ByRef Objekt As clsObjekt, Optional ByVal Klemme As Short = 1) As Boolean
    End Interface
    ''' <summary>
    ''' Quantities indexed by position; ListeBerechnungDaten reads indices 0 to 3.
    ''' </summary>
    Public Interface IStrom
        ReadOnly Property Ub0() As Double
        ReadOnly Property U(ByVal Index As Short) As Komplex
        Default Property I(ByVal Index As Short) As Komplex
        ReadOnly Property P(ByVal Index As Short) As Double
        ReadOnly Property Q(ByVal Index As Short) As Double
    End Interface
    Public Interface IVerschaltbar
        Function HatVerschaltungsfehler(ByVal verschaltung As clsVerschaltung) As Boolean
        Function IsVerschaltungMehrdeutig(ByVal verschaltung As clsVerschaltung) As Boolean
        Property VerschaltungPruefen() As Boolean
    End Interface
    Public Interface IVerschaltung
        ReadOnly Property Verschaltung() As clsVerschaltung
    End Interface

#Region "SLP Parameter"

    ''' <summary>
    ''' Kept in Param through Parameter, so unlike the SLP coordinates it is copied by CopyParam and
    ''' listed by name; the value is written with Str and read back with CInt.
    ''' </summary>
    Public Property SLPPosNr() As Integer
        Get
            Return CInt(Parameter(cParam_SLP_PosNr))
        End Get
        Set(ByVal Value As Integer)
            Parameter(cParam_SLP_PosNr) = Str(Value)
        End Set
    End Property
    Public Property SLPRichtung() As Integer
        Get
            Return CInt(Parameter(cParam_SLP_Richtung))
        End Get
        Set(ByVal Value As Integer)
            Parameter(cParam_SLP_Richtung) = Str(Value)
        End Set
    End Property
    ''' <summary>
    ''' A 1-based grid cell; X2PxSLP and Y2PxSLP turn it into pixels.
    ''' </summary>
    Public Property SLPKoordinateX() As Integer
        Get
            Return _SLPKoordinateX
        End Get
        Set(ByVal value As Integer)
            If value <> _SLPKoordinateX Then
                _SLPKoordinateX = value
            End If
        End Set
    End Property
    Public Property SLPKoordinateY() As Integer
        Get
            Return _SLPKoordinateY
        End Get
        Set(ByVal value As Integer)
            If value <> _SLPKoordinateY Then
                _SLPKoordinateY = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' True only when the branch's incoming object is a clsVerteilung whose SLP configuration for
    ''' that terminal reports KY = -1. No branch, no connection or any other object type gives
    ''' False.
    ''' </summary>
    Protected ReadOnly Property SLPIsObenAngeschlossen() As Boolean
        Get
            Dim ret As Boolean = False
            Dim OE As clsObjekt = Nothing
            Dim Klemme As Short
            Dim KX As Integer
            Dim KY As Integer

            If Zweig IsNot Nothing AndAlso Zweig.Get_ConnectionIN(OE) AndAlso Zweig.Get_KlemmeIN(Klemme) AndAlso OE IsNot Nothing Then
                If TypeOf OE Is clsVerteilung Then
                    CType(OE, clsVerteilung).Get_ConfigSLP(KX, KY, Klemme)
                    If KY = -1 Then ret = True Else ret = False
                End If
            End If
            Return ret
        End Get
    End Property
    ''' <summary>
    ''' The base has no SLP visual, so SLPVisual throws unless an override returns True.
    ''' </summary>
    Public Overridable ReadOnly Property SLPHasVisual() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region "SLP Visualisierung"

    ''' <summary>
    ''' Selects the error pens in SLPLinePen and SLPLinePenLight.
    ''' </summary>
    Protected Overridable ReadOnly Property SLPHatFehler() As Boolean
        Get
            Return False
        End Get
    End Property
    Protected ReadOnly Property SLPLinePen() As Pen
        Get
            If Not SLPHatFehler Then Return clsDef.SLPTheme.Pen Else Return clsDef.SLPTheme.PenError
        End Get
    End Property
    Protected ReadOnly Property SLPLinePenLight() As Pen
        Get
            If Not SLPHatFehler Then Return clsDef.SLPTheme.PenLight Else Return clsDef.SLPTheme.PenLightError
        End Get
    End Property

    ''' <summary>
    ''' Der SLP-Visual positioniert sich bereits auf die x-/y-Position (Einheiten = 100px).
    ''' </summary>
    Public ReadOnly Property SLPVisual(ByVal info As SLPUpdateInfo) As DrawingVisual
        Get
            ' The object draws itself in local cell coordinates. Each of the two identical
            ' translations is popped before the next push, so the debug text is placed at the same
            ' cell origin without stacking the offsets.
            If Not SLPHasVisual Then Throw New Exception("Dieses Objekt hat kein SLP-Visual.")

            Dim v As New DrawingVisual()
            Dim dc As DrawingContext = v.RenderOpen

            dc.PushTransform(New TranslateTransform(X2PxSLP(SLPKoordinateX), Y2PxSLP(SLPKoordinateY)))
            UpdateVisualSLP(dc, info)
            dc.Pop()

            dc.PushTransform(New TranslateTransform(X2PxSLP(SLPKoordinateX), Y2PxSLP(SLPKoordinateY)))
            If Anwendung.Programm.DebugAnzeige > 0 Then drawDebugInfoSLP(dc)
            dc.Pop()

            dc.Close()
            Return v
        End Get
    End Property
    ''' <summary>
    ''' Grid cells are 1-based: x = 1 maps to 0 and x = 3 maps to twice SLP_CELL_WIDTH.
    ''' </summary>
    Public Shared Function X2PxSLP(ByVal x As Integer) As Double
        Return (x - 1) * clsDef.SLP_CELL_WIDTH
    End Function
    Public Shared Function Y2PxSLP(ByVal y As Integer) As Double
        Return (y - 1) * clsDef.SLP_CELL_HEIGHT
    End Function
    ''' <summary>
    ''' Base drawing: one filled cell; overrides draw the actual SLP symbol.
    ''' </summary>
    Protected Overridable Sub UpdateVisualSLP(ByVal dc As DrawingContext, ByVal info As SLPUpdateInfo)
        dc.DrawRectangle(Brushes.PaleGoldenrod, Nothing, New Rect(0, 0, clsDef.SLP_CELL_WIDTH, clsDef.SLP_CELL_HEIGHT))
    End Sub


    ''' <summary>
    ''' Mirrors vertically about y = 50, so y = 0 maps to 100 and y = 100 maps to 0; each push must
    ''' be matched by popSpiegeltransform.
    ''' </summary>
    Protected Sub pushSpiegeltransform(ByVal dc As DrawingContext)
        dc.PushTransform(New ScaleTransform(1, -1, 0, 50))
    End Sub
    Protected Sub popSpiegeltransform(ByVal dc As DrawingContext)
        dc.Pop()
    End Sub

    ''' <summary>
    ''' Four lines of text 10 px apart: display name, class name, "(x, y); posnr/direction" and the
    ''' ID.
    ''' </summary>
    Private Sub drawDebugInfoSLP(ByVal dc As DrawingContext)
        dc.DrawTextEx(Param_Name2, New Point(0, 0), 250, _
                          FontWeights.Normal, Brushes.SeaGreen, _
                          10, TextAlignment.Center, False)
        dc.DrawTextEx(clsETNetz.ClassIDName(ClassID), New Point(0, 10), 250, _
                          FontWeights.Normal, Brushes.SeaGreen, _
                          10, TextAlignment.Center, False)
        dc.DrawTextEx("(" & SLPKoordinateX.ToString & ", " & _
                            SLPKoordinateY.ToString & "); " & _
                            SLPPosNr.ToString & "/" & _
                            SLPRichtung.ToString, New Point(0, 20), 250, _
                            FontWeights.Normal, Brushes.SeaGreen, _
                            10, TextAlignment.Center, False)
        dc.DrawTextEx("ID = " & ID.ToString, New Point(0, 30), 250, _
                          FontWeights.Normal, Brushes.SeaGreen, _
                          10, TextAlignment.Center, False)
    End Sub
    ''' <summary>
    ''' A manual CRLF splits the name and skips both break characters. Otherwise the name is cut
    ''' after breakAfter characters: "Verteiler1" with 8 gives "Verteile" and "r1". A short name
    ''' leaves the second line empty. Param_Name is used, so an empty name falls back to the import
    ''' id.
    ''' </summary>
    Protected Sub Name2Zeilig(ByRef strText1 As String, ByRef strText2 As String, Optional ByVal breakAfter As Integer = 8)
        Dim pos As Long
        strText1 = ""
        strText2 = ""
        pos = InStr(1, Param_Name, vbCrLf)
        If pos > 0 Then
            'Zeilenumbruch manuell vorgegeben
            strText1 = Left(Param_Name, pos - 1)
            strText2 = Mid$(Param_Name, pos + 2)
        Else
            'Zeilenumbruch automatisch nach <breakAfter> Buchstaben
            If Len(Param_Name) > breakAfter Then
                strText1 = Left(Param_Name, breakAfter)
                strText2 = Mid(Param_Name, breakAfter + 1)
            Else
                strText1 = Param_Name
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the default break after 8 characters and draws the second line only when it is not
    ''' empty.
    ''' </summary>
    Protected Sub drawNameZweizeilig(ByVal dc As DrawingContext, ByVal ptStart1 As Point, ByVal ptStart2 As Point,
                                     ByVal width As Double, ByVal fontSize As Double, ByVal fontWeight As FontWeight,
                                     Optional ByVal alignment As TextAlignment = TextAlignment.Center)
        Dim strName1, strName2 As String
        strName1 = "" : strName2 = ""
        Name2Zeilig(strName1, strName2)
        If Len(strName2) > 0 Then
            dc.DrawTextEx(strName1, ptStart1, width, fontWeight, Brushes.Black, fontSize, alignment, False)
            dc.DrawTextEx(strName2, ptStart2, width, fontWeight, Brushes.Black, fontSize, alignment, False)
        Else
            dc.DrawTextEx(strName1, ptStart1, width, fontWeight, Brushes.Black, fontSize, alignment, False)
        End If
    End Sub
#End Region
End Class
