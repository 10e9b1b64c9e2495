' Gathers shared definitions for the network editor: integer codes and enums for consumer symbols,
' distributor positions, error flags, statuses, label kinds and object class IDs, together with
' WPF colours, brushes, a typeface and two pen sets for the VAP and SLP drawings. Shared fields
' are initialised in declaration order before the shared constructor runs, so both themes build
' their pens from the default and error brushes before the constructor freezes those brushes. The
' nested interfaces ISchutzorgan and IParam only declare contracts for other classes to implement.
Imports System.Windows.Media
Imports System.Windows

Public Class clsDef

    Public Const PEN_N_PE As Integer = 0
    Public Const PEN_PE As Integer = 1
    Public Const PEN_PEN As Integer = 2

    ''' <summary>
    ''' Symbole im VAP
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enmVerbraucherSymbol
        '---Standard-Symbole---
        Allgemein1L = 0
        ''' <summary>
        ''' Every value is explicit, so the standard symbols run from 0 to 52 without gaps and the
        ''' later groups start at 301, 311, 321, 401 and 421; inserting a member never shifts
        ''' existing numbers.
        ''' </summary>
        Allgemein2L = 1
        Allgemein3L = 2
        Gluehlampe = 3
        Warmwasser = 4
        Motor = 5
        Steckdose = 6
        HHGeraet = 7
        Heizung = 8
        Herd = 9
        Vtilator = 10
        Kuehlgeraet = 11
        Durchlauferhitzer = 12
        HeisswasserSpeicher30 = 13
        HeisswasserSpeicher80 = 14
        Herd4 = 15
        Friteuse = 16
        TiefkuehlGeraet = 17
        SpuelMaschine = 18
        HandTrockner = 19
        HeisswasserGeraet = 20
        KlimaGeraet = 21
        Mikrowelle = 22
        Raumheizung = 23
        SpeicherOfen = 24
        SpeicherofLuefter = 25
        RauchMelder = 26
        BrandMelder = 27
        EinbruchsMelder = 28
        Gleichrichter = 29
        ElektroAllgemein = 30
        Leuchtstoff1 = 31
        Leuchtstoff2 = 32
        Leuchtstoff3 = 33
        Leuchtstoff4 = 34
        KuechenMaschine = 35
        LampeMitSteckdose = 36
        LampeMitSchalter = 37
        LampeMitDimmer = 38
        Scheinwerfer = 39
        SicherheitsleuchteKreis = 40
        SicherheitsleuchteVersorg = 41
        Waschmaschinemit = 42    'ein Symbol doppelt
        Backofen = 43
        Waermeplatte = 44
        Trockner = 45
        Waschmaschineohne = 46
        Blitzgeraet = 47
        Kompensationsanlage = 48
        Solargeraet = 49
        Verteiler = 50
        Generator = 51
        AllgemeinDose = 52

        '---KVG---
        LeuchtstoffKVG1 = 301
        LeuchtstoffKVG2 = 302
        LeuchtstoffKVG3 = 303
        LeuchtstoffKVG4 = 304
        LeuchtstoffKVG1kom = 311
        LeuchtstoffKVG2kom = 312
        LeuchtstoffKVG3kom = 313
        LeuchtstoffKVG4kom = 314

        '---EVG---
        LeuchtstoffEVG1 = 321
        LeuchtstoffEVG2 = 322
        LeuchtstoffEVG3 = 323
        LeuchtstoffEVG4 = 324

		'---HaloTrafo---
		HalogenEVG = 421
		''' <summary>
		''' Declared after 421 but valued 401; the order in the source does not affect enum numbers.
		''' </summary>
		HalogenTrafo = 401

		Dummy = 999
	End Enum

    ''' <summary>
    ''' Symbole im SLP
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enmVerteilerTyp
        ''' <summary>
        ''' Values do not follow position order (Erster is 3 and Einziger is 4), so compare members
        ''' directly rather than by size.
        ''' </summary>
        Mitte = 0
        Letzter = 1
        nur_Linie = 2
        Erster = 3
        Einziger = 4
	End Enum

	''' <summary>
	''' Flags mit festgestellten Fehlern während der Prüfung
	''' </summary>
	''' <remarks></remarks>
	<Flags()>
	Public Enum FlagFehlerStatus As Integer
		''' <summary>
		''' Each member is a separate power of two, so states combine with Or and are tested with
		''' And. For example, Fehler_Spannungsfall Or Fehler_Erdung gives 8 + 1024 = 1032, and (1032
		''' And Fehler_Erdung) &lt;&gt; 0 is True. kein has no bit, so it cannot be tested with And.
		''' </summary>
		kein = 0
		Fehler_Leiterzuordnung = 1
		Fehler_Kein_Spannungsfall = 2
		Fehler_Keine_Strombegrenzung = 4
		Fehler_Spannungsfall = 8
		Fehler_Spannungsfall_50 = 16
		Fehler_StaffelungSchutzorgane = 32
		Fehler_UeberstromLeitung = 64
		Fehler_Strombelastung = 128
		Fehler_Verbraucher = 256
		Fehler_Kurzschlussschutz = 512
		Fehler_Erdung = 1024
		Fehler_Kein_HAK = 2048
        Fehler_SchutzorganVerschaltung = 4096
        Fehler_SchutzorganBetriebsstrom = 8192
        ''' <summary>
        ''' From here on the values are written as 2 ^ n; the highest, 2 ^ 21 = 2097152, leaves bits
        ''' 22 to 30 free within the Integer base type.
        ''' </summary>
        Fehler_Selektivitaet = 2 ^ 14  '16384
		Fehler_Stromkreis = 2 ^ 15   '32768
		Fehler_AderAnzahl = 2 ^ 16  '65536 
		Fehler_BMK_Undefiniert = 2 ^ 17  '131072  
		Fehler_BMK_NichtEindeutig = 2 ^ 18
		Fehler_BMK_FalscheAnzahl = 2 ^ 19
        Fehler_SchutzorganVerschaltungMehrdeutig = 2 ^ 20   '1048576 
        ''' <summary>
        ''' Kein Fehler: der Lastfluss des Zweiges wurde berechnet. AddFehler setzt dafür den Status
        ''' nicht auf Fehler.
        ''' </summary>
        BerechnungPositiv = 2 ^ 21
	End Enum

    Public Enum enmButtonStatus
        Edit
        Berechnung
        Pruefung
        ''' <summary>
        ''' Bearbeiten, NetzAuswahl and normal_zeichnen are aliases with value 0, the same as Edit,
        ''' so at runtime they cannot be told apart and they match the same Select Case branch as
        ''' Edit.
        ''' </summary>
        Bearbeiten = Edit
        NetzAuswahl = Edit
        normal_zeichnen = Edit
    End Enum

    Public Enum enmSelektivitaetStatus
        undefiniert = 0
        SelektivK1 = 1
        SelektivK2 = 2
        NichtSelektiv = 3
    End Enum

    Public Enum enmControlStatus
        ''' <summary>
        ''' Hidden, Disabled and Enabled take the implicit values 0, 1 and 2, so Visible continues
        ''' the sequence.
        ''' </summary>
        Hidden
        Disabled
        Enabled
        ''' <summary>Shown, not changeable (001 writes 3 for "Nicht veränderbar").</summary>
        Visible = 3
    End Enum

    ''' <summary>
    ''' Kompletter Netzplan oder nur Aktives Dokument
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enmDokumentAuswahltyp
        Gesamt
        Aktiv
        Alle
    End Enum

    Public Enum enmObjektStatus
        ''' <summary>
        ''' Only Fehler is positive; the other non-ok states are negative (-1, -2, -4, -5), so a
        ''' test for greater than zero isolates Fehler.
        ''' </summary>
        ok = 0
        Undefiniert = -1       'Es konnte kein eindeutiger Zustand festgelegt werden  -> z.B. zwischen zwei identischen Widerständen
        Geprueft = -2          'Standartmäßige Prüfung erfolgt
        Keine_Pruefung = -4    'LS-Schalter, nur Verbraucher   -    keine Pruefung möglich
        Ueberstrom_ok_Verbraucher = -5
        Fehler = 1
    End Enum

    ''' <summary>
    ''' Maximaler Spannungsfall bei Prüfung oder Auslegung
    ''' </summary>
    ''' <remarks></remarks>
    Public Const UnDefault As Double = 400.0

    Public Const SLP_CELL_WIDTH As Double = 250.0
    Public Const SLP_CELL_HEIGHT As Double = 100.0

    ''' <summary>
    ''' Leistung Reihenhaus nur Gewerbe [kW]
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Verbraucher_nur_Gewerbe = "5,48"

    ''' <summary>
    ''' These colours are mutable shared fields, but the brushes and pens below are built from their
    ''' values once, during type initialisation. Reassigning a colour later does not recolour
    ''' BrushDefault, BrushError or any theme pen.
    ''' </summary>
    Public Shared Color_Default As Color = Colors.Black
    Public Shared Color_ErrorSymbol As Color = Colors.Red

    Public Shared Color_UndefinedSymbol As Color = Color.FromRgb(171, 171, 171)

    Public Shared Color_AnlagenplanText As Color = Colors.MediumBlue

    Private Shared _BrushDefault As Brush = New SolidColorBrush(Color_Default)
    Public Shared ReadOnly Property BrushDefault() As Brush
        Get
            Return _BrushDefault
        End Get
    End Property

    Private Shared _BrushError As Brush = New SolidColorBrush(Color_ErrorSymbol)
    Public Shared ReadOnly Property BrushError() As Brush
        Get
            Return _BrushError
        End Get
    End Property
    ''' <summary>
    ''' Runs after all shared field initialisers, so the brushes already exist and have already been
    ''' handed to the theme pens when they are frozen. A frozen brush can no longer be changed and
    ''' may be used from threads other than the one that created it.
    ''' </summary>
    Shared Sub New()
        freezeData()
    End Sub

    Private Shared Sub freezeData()
        _BrushDefault.Freeze()
        _BrushError.Freeze()
    End Sub

    Private Shared _FontBeschriftung As New Typeface(New FontFamily("Trebuchet MS"), FontStyles.Normal, FontWeights.Normal, FontStretches.Normal)
    Public Shared ReadOnly Property FontBeschriftung() As Typeface
        Get
            Return _FontBeschriftung
        End Get
    End Property

    Private Shared _FontSizeBeschriftung As Double = 16
    Public Shared ReadOnly Property FontSizeBeschriftung() As Double
        Get
            Return _FontSizeBeschriftung
        End Get
    End Property

    ''' <summary>
    ''' This initialiser must stay below _BrushDefault and _BrushError. Shared fields are set in
    ''' source order, and VAPThemeBase reads BrushDefault and BrushError while building its pens,
    ''' which would otherwise receive Nothing.
    ''' </summary>
    Private Shared _VAPTheme As New VAPThemeBase
    Public Shared ReadOnly Property VAPTheme() As VAPThemeBase
        Get
            Return _VAPTheme
        End Get
    End Property

    Private Shared _SLPTheme As New SLPThemeBase
    Public Shared ReadOnly Property SLPTheme() As SLPThemeBase
        Get
            Return _SLPTheme
        End Get
    End Property

    ''' <summary>
    ''' Richtung im SLP für Kopieren von Objekten
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enmSLPRichtung
        NachOben = -1
        NachUnten = 1
    End Enum

    ''' <summary>
    ''' These carry the same numbers as enmSLPRichtung but as plain integers, so they can be added
    ''' directly as a one-step offset of -1 or +1.
    ''' </summary>
    Public Const SLPNachOben As Integer = -1
    Public Const SLPNachUnten As Integer = 1

    Public Enum enmLabel
        ''' <summary>
        ''' Kein is 0 and the following members count up implicitly, ending with DeltaU at 11.
        ''' </summary>
        Kein = 0
        U
        I
        P
        Q
        SpngF
        IBegr
        Ikmin
        ta
        Iausl
        Ikmax
        DeltaU
    End Enum

    Public Enum enmClassID
        unbekannt = 0
        None = unbekannt
        Netzeinspeisung = 1
        Leitung = 2
        Verbraucher = 3
        Verteilung = 4
        Zaehler = 5
        Sicherung_HAK = 6
        Sicherung_F = 7
        Sicherung_FI = 8
        Zweig = 9

        Sicherung_LS = 10
        Motorschutz = 11
        Sicherung_FLT = 12
        Sicherung_SHLS = 13
        Schalter_Normal = 14

        Klemme = 15
        Kommentar = 16
        Leistungsschalter = 17
        Sicherung_LSFI = 18
		''' <summary>
		''' No member has the value 19, and besides the named values up to 22 and BE_ENDE = 25, the
		''' values 23 and 24 are unused.
		''' </summary>
		Verlaengerung = 20
		Baustromverteiler = 21
        ' Von den Verteilerplänen (017) abgefragt: Verzweigung ist der Knoten, Sammelschiene der Zweig;
        ' vbNetz und BE_ENDE trägt kein Objekt des Netzeditors.
        vbNetz = 22
        ''' <summary>
        ''' Verzweigung equals Verteilung (4) and Sammelschiene equals Zweig (9), so a stored class
        ''' ID cannot show which of the two names was meant.
        ''' </summary>
        Verzweigung = Verteilung
        Sammelschiene = Zweig
        BE_ENDE = 25
	End Enum

    ''' <summary>
    ''' As a Structure it is copied on assignment and when passed ByVal, so a callee changing
    ''' SymbolID, Text or Anzahl does not change the caller's copy.
    ''' </summary>
    Public Structure stcSymbolOptionen

        Public ClassID As enmClassID
        Public Objekt As clsObjekt

        Public SymbolID As Short
        Public SymbolDrawColor As Color
        Public Text As String
        Public Anzahl As Short

        Public Verschaltung As clsVerschaltung

    End Structure

    ''' <summary>
    ''' The fields start as empty strings and black, so an item built with the parameterless
    ''' constructor starts out with non-Nothing name and value. The setters raise no change
    ''' notification, unlike ManuelleStueckliste, so a grid bound to an item does not refresh after
    ''' an edit.
    ''' </summary>
    Public Class clsGridViewInfoItem
        Private _name As String = ""
        Private _value As String = ""
        Private _color As Color = Colors.Black

        Public Sub New()
        End Sub
        Public Sub New(ByVal n As String, ByVal v As String)
            _name = n
            _value = v
        End Sub
        Public Sub New(ByVal n As String, ByVal v As String, ByVal c As Color)
            _name = n
            _value = v
            _color = c
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value

            End Set
        End Property

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = value

            End Set
        End Property

        Public Property Color() As Color
            Get
                Return _color
            End Get
            Set(ByVal value As Color)
                _color = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the same three values as clsGridViewInfoItem but as a value type with no defaults. An
    ''' unset Farbe is the Color with all channels zero, which is fully transparent rather than
    ''' black.
    ''' </summary>
    Public Structure stcInfoZeile
        Public Name As String
        Public Wert As String
        Public Farbe As Color
    End Structure

    Public Class VAPThemeBase

        ''' <summary>
        ''' The normal, light and strong pens are 1, 0.5 and 1.5 units wide, each in a default and
        ''' an error variant.
        ''' </summary>
        Private _Pen As New Pen(Netzeditor.clsDef.BrushDefault, 1)
        Public ReadOnly Property Pen() As Pen
            Get
                Return _Pen
            End Get
        End Property

        Private _PenError As New Pen(Netzeditor.clsDef.BrushError, 1)
        Public ReadOnly Property PenError() As Pen
            Get
                Return _PenError
            End Get
        End Property

        ''' <summary>
        ''' DashStyle is set in the object initialiser because, once the pen is frozen, any change
        ''' to it throws InvalidOperationException.
        ''' </summary>
        Private _PenDot As New Pen(Netzeditor.clsDef.BrushDefault, 1) With {.DashStyle = DashStyles.Dot}
        Public ReadOnly Property PenDot() As Pen
            Get
                Return _PenDot
            End Get
        End Property

        Private _PenLight As New Pen(Netzeditor.clsDef.BrushDefault, 0.5)
        Public ReadOnly Property PenLight() As Pen
            Get
                Return _PenLight
            End Get
        End Property

        Private _PenLightError As New Pen(Netzeditor.clsDef.BrushError, 0.5)
        Public ReadOnly Property PenLightError() As Pen
            Get
                Return _PenLightError
            End Get
        End Property

        Private _PenStrong As New Pen(Netzeditor.clsDef.BrushDefault, 1.5)
        Public ReadOnly Property PenStrong() As Pen
            Get
                Return _PenStrong
            End Get
        End Property

        Private _PenStrongError As New Pen(Netzeditor.clsDef.BrushError, 1.5)
        Public ReadOnly Property PenStrongError() As Pen
            Get
                Return _PenStrongError
            End Get
        End Property

        ''' <summary>
        ''' Each instance freezes its own pens here; the shared VAPTheme is the one instance clsDef
        ''' creates.
        ''' </summary>
        Public Sub New()
            _Pen.Freeze()
            _PenError.Freeze()
            _PenDot.Freeze()
            _PenLight.Freeze()
            _PenLightError.Freeze()
            _PenStrong.Freeze()
            _PenStrongError.Freeze()
        End Sub
    End Class

    Public Class SLPThemeBase

        ''' <summary>
        ''' Each SLP pen is half a unit heavier than its VAP counterpart (1.5 against 1, and 1
        ''' against 0.5). PenLeitung at 3 has no error variant, and there is no strong pen.
        ''' </summary>
        Private _Pen As New Pen(clsDef.BrushDefault, 1.5)
        Public ReadOnly Property Pen() As Pen
            Get
                Return _Pen
            End Get
        End Property

        Private _PenError As New Pen(clsDef.BrushError, 1.5)
        Public ReadOnly Property PenError() As Pen
            Get
                Return _PenError
            End Get
        End Property

        Private _PenDot As New Pen(clsDef.BrushDefault, 1.5) With {.DashStyle = DashStyles.Dot}
        Public ReadOnly Property PenDot() As Pen
            Get
                Return _PenDot
            End Get
        End Property

        Private _PenLight As New Pen(clsDef.BrushDefault, 1)
        Public ReadOnly Property PenLight() As Pen
            Get
                Return _PenLight
            End Get
        End Property

        Private _PenLightError As New Pen(clsDef.BrushError, 1)
        Public ReadOnly Property PenLightError() As Pen
            Get
                Return _PenLightError
            End Get
        End Property

        Private _PenLeitung As New Pen(clsDef.BrushDefault, 3)
        Public ReadOnly Property PenLeitung() As Pen
            Get
                Return _PenLeitung
            End Get
        End Property

        ''' <summary>
        ''' Plain Double values; unlike the pens, they need no freezing.
        ''' </summary>
        Private _FontSizeElement As Double = 12
        Public ReadOnly Property FontSizeElement() As Double
            Get
                Return _FontSizeElement
            End Get

        End Property

        Private _FontSizeAbgang As Double = 14
        Public ReadOnly Property FontSizeAbgang() As Double
            Get
                Return _FontSizeAbgang
            End Get
        End Property

        Public Sub New()
            _Pen.Freeze()
            _PenError.Freeze()
            _PenDot.Freeze()
            _PenLight.Freeze()
            _PenLightError.Freeze()
            _PenLeitung.Freeze()
		End Sub
	End Class

    ''' <summary>
    ''' SelektivitaetStatus and SelektivitaetBezugsSchutzorgan are read-write, so a check can store
    ''' a status together with the other ISchutzorgan it refers to. Both Abschaltzeit functions take
    ''' a current and return a Double, and callers that omit SelektivitaetsPruefung pass False.
    ''' </summary>
    Public Interface ISchutzorgan

        ReadOnly Property IstUeberstromSchutz As Boolean

        Property SelektivitaetStatus As enmSelektivitaetStatus
        Property SelektivitaetBezugsSchutzorgan As ISchutzorgan

        ReadOnly Property Bezeichnung As String
        ReadOnly Property SchutzorganNennstrom As Double
        ReadOnly Property SchutzorganCharakteristik As String

        Function Abschaltzeit_min(ByVal Strom As Double, Optional ByVal SelektivitaetsPruefung As Boolean = False) As Double
        Function Abschaltzeit_max(ByVal Strom As Double, Optional ByVal SelektivitaetsPruefung As Boolean = False) As Double
        ReadOnly Property SchutzorganNennstrom_max As Double
    End Interface

    ''' <summary>
    ''' Because Parameter is the Default property, an implementer can be indexed directly, as in
    ''' obj("Name"), to read or set one parameter string.
    ''' </summary>
    Public Interface IParam

        Property ParamBezugsposition As Int16
        ReadOnly Property ParameterListe As List(Of String)
        Default Property Parameter(ByVal Name As String) As String

    End Interface

End Class
