' Holds the conductor layout of one side of a network object: which phases are present, as a bit
' mask (L1=1, L2=2, L3=4), and how the protective conductor is arranged. Both values live as
' strings in a parameter dictionary that the caller passes in. Instances come only from CreateIN
' or CreateOUT, which bind them to an input or an output connection. Changing Leiter or PEN
' through Parameter refreshes the upstream distribution's symbol for input-side instances. Derived
' properties count the conductors, and the shared helpers copy a layout across a distribution or
' check that two layouts are compatible.
Imports Schutz
Imports SyviNor
Imports System.Windows.Forms
Imports InstromKernel
Imports System.Math

Public Class clsVerschaltung
  Implements clsDef.IParam

  ''' <summary>
  ''' Holds values as strings, so numeric values such as the PEN mode and the phase mask are stored
  ''' as their decimal text and parsed again by the typed properties.
  ''' </summary>
  Private _ParamBezug As Dictionary(Of String, String)

  Private Const cParam_PEN As String = "PEN"
  Private Const cParam_Leiter As String = "Leiter"

  ''' <summary>Leiter </summary>
  Public Const LeiterDreiphasig As Short = CShort(LeiterFlags.L1 Or LeiterFlags.L2 Or LeiterFlags.L3)

  Private _ConnectIN As clsObjekt.IConnectIN
  Private _ConnectOUT As clsObjekt.IConnectOUT

  ''' <summary>
  ''' Writes the defaults into the dictionary it receives, replacing any values already stored under
  ''' these two keys, so every later read of Leiter or PEN finds an entry.
  ''' </summary>
  Private Sub New(ParamBezug As Generic.Dictionary(Of String, String))
    _ParamBezug = ParamBezug

    'nicht Nothing, da sonst Properties ohne Abfragen verwendet werden können.
    _ParamBezug.Item(cParam_PEN) = CShort(enmPEN.PEN)
    _ParamBezug.Item(cParam_Leiter) = LeiterDreiphasig
  End Sub

  ''' <summary>
  ''' Only objects deriving from clsObjekt are accepted, because Bezugsobjekt later casts the stored
  ''' connection to clsObjekt.
  ''' </summary>
  Public Shared Function CreateIN(connectIN As clsObjekt.IConnectIN, ParamBezug As Generic.Dictionary(Of String, String)) As clsVerschaltung
    If TypeOf connectIN Is clsObjekt Then
      Return New clsVerschaltung(ParamBezug) With {._ConnectIN = connectIN}
    Else
      Throw New ArgumentException("Es wird ein Objekt erwartet.")
    End If
  End Function

  Public Shared Function CreateOUT(connectOUT As clsObjekt.IConnectOUT, ParamBezug As Generic.Dictionary(Of String, String)) As clsVerschaltung
    If TypeOf connectOUT Is clsObjekt Then
      Return New clsVerschaltung(ParamBezug) With {._ConnectOUT = connectOUT}
    Else
      Throw New ArgumentException("Es wird ein Objekt erwartet.")
    End If
  End Function

  ''' <summary>
  ''' Exactly one of the two connection fields is set by the factories, so a null input connection
  ''' means this instance describes an output side.
  ''' </summary>
  Public ReadOnly Property IsEingangsverschaltung As Boolean
    Get
      Return Not _ConnectIN Is Nothing
    End Get
  End Property

  Public ReadOnly Property Bezugsobjekt As clsObjekt
    Get
      If IsEingangsverschaltung Then
        Return DirectCast(_ConnectIN, clsObjekt)
      Else
        Return DirectCast(_ConnectOUT, clsObjekt)
      End If
    End Get
  End Property

    ''' <summary>Liste der Parameter, die für die Dokumentation abgefragt werden.
    ''' Die Reihenfolge ist hier im Hinblick auf die Reihenfolge der Erfassung festgelegt.
    ''' </summary>
    ''' <remarks>Nur Parameter berücksichtigen, die auch erfassbar sind.</remarks>
    Public Overridable ReadOnly Property ParameterListe As List(Of String) Implements clsDef.IParam.ParameterListe
    Get
      ' Builds a new list on each call, in the dictionary's enumeration order, so callers can
      ' change it without touching the parameters.
      Dim Liste As New List(Of String)

      For Each Entry As KeyValuePair(Of String, String) In _ParamBezug
        Liste.Add(Entry.Key)
      Next
      Return Liste
    End Get
  End Property

  ''' <summary>Für Modultest gedacht.</summary>
  ''' <remarks>Hack für C#-Testklasse</remarks>
  Public Property ParamBezugsposition As Short Implements clsDef.IParam.ParamBezugsposition
    Set(value As Short)
        ' nichts tun
    End Set
    Get
        Return 0
    End Get
  End Property

  ''' <summary>
  ''' Only input-side instances do anything here: the code finds the distribution feeding this
  ''' object and redraws that distribution's symbol at the terminal this object is attached to.
  ''' Output-side instances and unconnected inputs are left as they are.
  ''' </summary>
  Private Sub ResetVisual()
    Dim vert As clsVerteilung

    If IsEingangsverschaltung Then
      vert = Nothing
      If _ConnectIN.Get_ConnectionIN(vert) Then
        Dim KlemmeIN As Short
        _ConnectIN.Get_KlemmeIN(KlemmeIN)
        vert.ResetSymbolVisual(KlemmeIN)
      End If
    End If
  End Sub

  Public Property Parameter(Name As String) As String Implements clsDef.IParam.Parameter
    Get
      ' Unknown names make the dictionary lookup throw rather than return an empty value.
      Return _ParamBezug.Item(Name)
    End Get
    Set(value As String)
      Select Case Name
        Case cParam_Leiter
          ' Compares the stored strings, so the visual is redrawn only when the text actually
          ' changes.
          If _ParamBezug.Item(cParam_Leiter) = value Then Return
          _ParamBezug.Item(cParam_Leiter) = value
          ' weil IIN-Eingängen benötigt wird.
          ResetVisual()

        Case cParam_PEN
          If _ParamBezug.Item(cParam_PEN) = value Then Return
          _ParamBezug.Item(cParam_PEN) = value
          ' weil IIN-Eingängen benötigt wird.
          ResetVisual()

        Case Else
          ' Writes for names that are not already keys are dropped silently, so the set of
          ' parameters stays the one the owner supplied.
          If _ParamBezug.ContainsKey(Name) Then
            _ParamBezug.Item(Name) = value
          End If
      End Select
    End Set
  End Property

  Public Property Param_PEN As enmPEN
    Get
      ' Parses the stored text, for example "2", into the enum value PEN.
      Return CType(CShort(_ParamBezug.Item(cParam_PEN)), enmPEN)
    End Get
    Set(value As enmPEN)
      Parameter(cParam_PEN) = CStr(CInt(value))
    End Set
  End Property

  Public Property Param_Leiter As LeiterFlags
    Get
      Return CType(CShort(_ParamBezug.Item(cParam_Leiter)), LeiterFlags)
    End Get
    Set(ByVal value As LeiterFlags)
      Parameter(cParam_Leiter) = CStr(CInt(value))
    End Set
  End Property

  Public ReadOnly Property BetriebsartID As Integer
    Get
      Return GetBetriebsartID(AnzahlAussenleiter)
    End Get
  End Property

  Public ReadOnly Property Betriebsart As String
    Get
      Return Kabel.Betriebsart.Bezeichnung(AnzahlAussenleiter)
    End Get
  End Property

  Public ReadOnly Property AnzahlAussenleiter As Short
    Get
      ' Counts the set phase bits, for example a mask of 5 (L1 and L3) gives 2.
      Return AnzahlLeiter(Param_Leiter)
    End Get
  End Property

  ''' <summary>
  ''' Counts the conductors the wiring needs, or returns -1 when the combination is not accepted.
  ''' For three phases, N_PE gives 4, PE gives 3 and PEN gives 3. A single phase with PE gives -1,
  ''' and every other PEN mode also gives -1.
  ''' </summary>
  Public ReadOnly Property AnzahlNotwendigerLeiter As Short
    Get
      Dim Anzahl As Integer = AnzahlAussenleiter

      Select Case Param_PEN
        Case enmPEN.N_PE
          If Anzahl > 0 Then
            Return CShort(Anzahl + 1)
          Else
            Return -1
          End If
        Case enmPEN.PE
          If Anzahl > 1 Then
            Return CShort(Anzahl)
          Else
            Return -1
          End If
        Case enmPEN.PEN
          If Anzahl > 0 Then
            Return CShort(Anzahl)
          Else
            Return -1
          End If
        Case Else
          Return -1
      End Select
    End Get
  End Property

  Public ReadOnly Property Drehstrom As Boolean
    Get
      Return (AnzahlAussenleiter = 3)
    End Get
  End Property

  Public Sub SetLeiter(ByVal L1 As Boolean, ByVal L2 As Boolean, ByVal L3 As Boolean)
    ' Adds up the selected flag values, so L1 and L3 give 1 + 4 = 5. The setter then goes through
    ' Parameter, which redraws only when the value changes.
    Param_Leiter = CShort(IIf(L1, LeiterFlags.L1, 0) + IIf(L2, LeiterFlags.L2, 0) + IIf(L3, LeiterFlags.L3, 0))
  End Sub

  'Wenn kein Leiter bekannt ist, ist der Rückgabewert False.
  Public Function Phase(ByRef Nr As Short) As Boolean
    ' Only numbers 1 to 3 are mapped to a phase, and Nr is never written back despite being passed
    ' ByRef.
    If Nr = 1 Then
      Return L1
    ElseIf Nr = 2 Then
      Return L2
    ElseIf Nr = 3 Then
      Return L3
    End If
    Return Nothing
  End Function

  Public ReadOnly Property L1() As Boolean
    Get
      Return (Param_Leiter And LeiterFlags.L1) > 0
    End Get
  End Property

  Public ReadOnly Property L2() As Boolean
    Get
      Return (Param_Leiter And LeiterFlags.L2) > 0
    End Get
  End Property

  Public ReadOnly Property L3() As Boolean
    Get
      Return (Param_Leiter And LeiterFlags.L3) > 0
    End Get
  End Property

  Public ReadOnly Property HasPE As Boolean
    Get
      ' Only N_PE and PE count as having a separate protective conductor. PEN, ungeerdet and the
      ' switching modes return False.
      Return Param_PEN = enmPEN.N_PE OrElse Param_PEN = enmPEN.PE
    End Get
  End Property

  Public ReadOnly Property AnzahlNeutralleiter As Integer
    Get
      If Param_PEN = enmPEN.N_PE Then
        Return 1
      Else
        Return 0
      End If
    End Get
  End Property

  Public Sub CopyParam(ByVal oSrc As clsVerschaltung)
    ' Copies every entry of the source, including keys this dictionary did not have yet, and then
    ' redraws unconditionally, unlike the Parameter setter.
    For Each Entry As KeyValuePair(Of String, String) In oSrc._ParamBezug
      _ParamBezug(Entry.Key) = Entry.Value
    Next
    ResetVisual()
  End Sub

  Public Function Equal(ByVal Verschaltung_alt As clsVerschaltung) As Boolean
    ' Compares only the phase mask and the PEN mode, so other stored parameters may differ while
    ' this still returns True.
    If Param_Leiter <> Verschaltung_alt.Param_Leiter Then Return False
    If Param_PEN <> Verschaltung_alt.Param_PEN Then Return False
    Return True
  End Function

#Region " ****** TypeDefinitions ******"
  ' FlagsAttribute:
  ' The member names are interpreted as a list of valid bit 
  ' flag values. When the Enumeration.ToString method is called, 
  ' the member name is returned instead of the integral value, if 
  ' it exists. If a corresponding member name does not exist for 
  ' the value, Enumeration.ToString attempts to describe the 
  ' value as a combination of the names, joined by commas, of any 
  ' member values that correlate to individual bits in the value. 
  ' To test whether a member name exists or to get the member 
  ' name only, you can call the Enumeration.IsDefined method or 
  ' Enumeration.GetName. You can use Enumeration.GetName to 
  ' retrieve individual member names from an Enum 
  <Flags()> Public Enum LeiterFlags As Short
    L1 = 1
    L2 = 2
    L3 = 4
  End Enum

  Public Enum enmPEN As Integer
    N_PE = 0
    PE = 1
    PEN = 2
    ''' <summary>
    ''' Alias with the same value 1 as PE, so both names compare equal.
    ''' </summary>
    enmPE = PE
    ungeerdet = 3
    ' PEN-Aufschaltung, -Trennung und -Umschaltung (Stromlaufplan der Verteilerpläne)
    Aufschaltung = 4
    Trennung = 5
    Umschaltung = 6
  End Enum
#End Region

#Region " ****** BasisFragen ******"
  '*************************************************************************************************
  ' ****** BasisFragen ******
  ' Namensdefinition um Schutzleiter vom Kabel und Transformator
  Public Shared Function Schutzleiter(ByVal PEN As enmPEN) As String
    ' Every mode other than N_PE and PE, including ungeerdet and the switching modes, is named
    ' with the PEN text.
    Select Case PEN
      Case enmPEN.N_PE
        Return "N-PE"
      Case enmPEN.PE
        Return "PE"
      Case Else
        Return cParam_PEN
    End Select
  End Function

  Public Shared Function GetBetriebsartID(AnzahlLeitungen As Integer) As Integer
    'Auschluss aller Anschlüsse mit der Standart-Methode und Anzahl der Leiter 
    If AnzahlLeitungen = 3 Then
      Return 3
    Else
      Return 2
    End If
  End Function

#End Region

#Region " ****** BasisFunktionen ******"
  '*************************************************************************************************
  ' ****** BasisFunktionen ******
  Public Shared Function Uebernehmen_davor(ByVal Zielobjekt As clsObjekt.IVerschaltung) As Boolean
    Try
      Dim Bezugsobjekt As clsObjekt = Nothing
      Dim vert As clsVerteilung = Nothing

      ' Walks upstream from the target to the distribution feeding it, and then to the object
      ' feeding that distribution. That object's Leiter and PEN are copied onto the target through
      ' the typed setters, so the usual redraw applies. If either connection is missing the method
      ' returns False, and any cast or lookup failure is reported and also returns False.
      If DirectCast(DirectCast(Zielobjekt, clsObjekt), clsObjekt.IConnectIN).Get_ConnectionIN(vert) Then
        If vert.Get_ConnectionIN(Bezugsobjekt) Then
          With DirectCast(Bezugsobjekt, clsObjekt.IVerschaltung)
            Zielobjekt.Verschaltung.Param_Leiter = .Verschaltung.Param_Leiter
            Zielobjekt.Verschaltung.Param_PEN = .Verschaltung.Param_PEN
          End With
          Return True
        End If
      End If
      Return False
    Catch ex As Exception
      Call SyviNor.AppError.Message(ex, False)
      Return False
    End Try
  End Function

  Public Shared Function Uebernehmen_dahinter(ByVal ZielZweig As clsZweig, Optional ByVal Klemme As Short = 1) As Boolean
    Try
      Dim Bezugsobjekt As clsObjekt = Nothing
      Dim vert As clsVerteilung = Nothing

      ' Always starts from output 1 of the branch, then takes the distribution's outgoing object
      ' at the given terminal as the source to copy from.
      If ZielZweig.Get_ConnectionOUT(vert, 1) Then
        If vert.Get_ConnectionOUT(Bezugsobjekt, Klemme) Then
          If Not Bezugsobjekt Is Nothing Then
            With DirectCast(Bezugsobjekt, clsObjekt.IVerschaltung)
              ZielZweig.Verschaltung.Param_Leiter = .Verschaltung.Param_Leiter
              ZielZweig.Verschaltung.Param_PEN = .Verschaltung.Param_PEN
            End With
            Return True
          End If
        End If
      End If
      Return False
    Catch ex As Exception
      Call SyviNor.AppError.Message(ex, False)
      Return False
    End Try
  End Function

  Public Shared Function AnzahlLeiter(Leiter As LeiterFlags) As Short
    ' Each And yields a flag value that IIf treats as True when it is not zero, so a mask of 6
    ' counts 2.
    Return CShort(IIf(Leiter And LeiterFlags.L1, 1, 0) + _
                  IIf(Leiter And LeiterFlags.L2, 1, 0) + _
                  IIf(Leiter And LeiterFlags.L3, 1, 0))
  End Function

  Public Shared Function AnzahlLeiter(L1 As Boolean, L2 As Boolean, L3 As Boolean) As Short
    Return CShort(IIf(L1, 1, 0) + IIf(L2, 1, 0) + IIf(L3, 1, 0))
  End Function

  Public Shared Function IstVerschaltung_ok(ByVal Eingang As LeiterFlags, ByVal Abgang As LeiterFlags) As Boolean
    ' True when every phase of the outgoing side is also present on the incoming side. With an
    ' incoming 7 and an outgoing 5 this gives 5 = 5, which is True. With an incoming 3 and an
    ' outgoing 4 this gives 0 <> 4, which is False.
    Return (Eingang And Abgang) = Abgang
  End Function

  Public Function GetLeiterInfo() As List(Of LeiterInfo)
    Dim res As New List(Of LeiterInfo)
    If L1 Then
      res.Add(New LeiterInfo() With {.IsL = True, .Name = "L1", .Index = 1})
    End If
    If L2 Then
      res.Add(New LeiterInfo() With {.IsL = True, .Name = "L2", .Index = 2})
    End If
    If L3 Then
      res.Add(New LeiterInfo() With {.IsL = True, .Name = "L3", .Index = 3})
    End If
    ' Index 4 is used by both N and PEN, and 5 is kept for PE, so drawing code that spaces lines
    ' by index keeps these positions fixed. Ungeerdet and the switching modes add no entry after
    ' the phases.
    If Param_PEN = enmPEN.N_PE Then
      res.Add(New LeiterInfo() With {.IsN = True, .Name = "N", .Index = 4})
      res.Add(New LeiterInfo() With {.IsPE = True, .Name = "PE", .Index = 5})
    ElseIf Param_PEN = enmPEN.PE Then
      res.Add(New LeiterInfo() With {.IsPE = True, .Name = "PE", .Index = 5})
    ElseIf Param_PEN = enmPEN.PEN Then
      res.Add(New LeiterInfo() With {.IsPEN = True, .Name = cParam_PEN, .Index = 4})
    End If
    Return res
  End Function

    ''' <summary>
    ''' Describes one conductor for display. Exactly one of the Is flags is set by GetLeiterInfo,
    ''' and Index gives its fixed position.
    ''' </summary>
    Public Class LeiterInfo
        Public Property IsL As Boolean = False
        Public Property IsN As Boolean = False
        Public Property IsPE As Boolean = False
        Public Property IsPEN As Boolean = False
        Public Property Name As String
        Public Property Index As Int32
    End Class
#End Region

End Class
