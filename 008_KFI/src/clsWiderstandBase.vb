' Abstract base for a switchable resistance that carries display metadata (titles, limits, scaling
' factor, unit prefix, significant digits). Widerstand and Vorhanden are persisted in
' WPFControls.Settings under keys built from the ID. When a SettingsLoaded notification arrives,
' both are reloaded. Each setter stores the value in settings first. Only when the value actually
' differs does it raise ValueChanged and then call the derived class's UpdateSystem.
Imports WPFControls

Public MustInherit Class clsWiderstandBase

    Sub New(ByVal ID As String, ByVal Titel1 As String, ByVal Titel2 As String, ByVal Widerstand As Double, _
                  ByVal MinValue As Double, ByVal MaxValue As Double, ByVal Faktor As Double, _
                  ByVal EinheitPraefix As String, ByVal SignificantDigits As Integer, ByVal Vorhanden As Boolean)
        _ID = ID
        _Titel1 = Titel1
        _Titel2 = Titel2
        _MinValue = MinValue
        _MaxValue = MaxValue
        _Faktor = Faktor
        _EinheitPraefix = EinheitPraefix
        _SignificantDigits = SignificantDigits
        ' Widerstand is set before Vorhanden. Both setters may call the overridable UpdateSystem
        ' while the derived constructor body has not yet run, so an override must not depend on
        ' fields that constructor assigns. Because _Widerstand starts at 0 and _Vorhanden at True,
        ' only a non-zero resistance or a False flag fires the event here; the settings are
        ' written in every case.
        Me.Widerstand = Widerstand
        'Die zugehörigen Gebahren des Leitungs-Querschnitts usw. wird auch ausgelöst
        Me.Vorhanden = Vorhanden

        AddHandler WPFControls.Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub

    Private ReadOnly Property ID As String
        Get
            Return _ID
        End Get
    End Property

    Public Event ValueChanged()

    Private _ID As String
    Private _Widerstand As Double
    Private _MaxValue As Double
    Private _MinValue As Double
    Private _Faktor As Double
    Private _EinheitPraefix As String
    Private _SignificantDigits As Integer
    Private _Titel1 As String
    Private _Titel2 As String

    Private _Vorhanden As Boolean = True

    ''' <summary>
    ''' Called after ValueChanged, and only when Widerstand or Vorhanden really changed, including
    ''' during base construction.
    ''' </summary>
    Protected MustOverride Sub UpdateSystem()

    Public Property Vorhanden() As Boolean
        Get
            Return _Vorhanden
        End Get
        Set(ByVal value As Boolean)
            ' The settings are written before the equality check, so every assignment is persisted
            ' even when nothing changes and no event fires.
            Settings.Bool(createSettingsKey("vorhanden")) = value
            If value = _Vorhanden Then Exit Property
            _Vorhanden = value
            RaiseEvent ValueChanged()
            UpdateSystem()
        End Set
    End Property

    Public Property Widerstand() As Double
        Get
            Return _Widerstand
        End Get
        Set(ByVal value As Double)
            Settings.Dbl(createSettingsKey("Widerstand")) = value
            If value = _Widerstand Then Exit Property
            _Widerstand = value
            RaiseEvent ValueChanged()
            UpdateSystem()
        End Set
    End Property

    Public ReadOnly Property Titel1() As String
        Get
            Return _Titel1
        End Get
    End Property

    Public ReadOnly Property Titel2() As String
        Get
            Return _Titel2
        End Get
    End Property

    Public ReadOnly Property EinheitPraefix() As String
        Get
            Return _EinheitPraefix
        End Get
    End Property

    Public ReadOnly Property MaxValue() As Double
        Get
            Return _MaxValue
        End Get
    End Property
    Public ReadOnly Property MinValue() As Double
        Get
            Return _MinValue
        End Get
    End Property

    Public ReadOnly Property Faktor() As Double
        Get
            Return _Faktor
        End Get
    End Property

    Public ReadOnly Property SignificantDigits() As Double
        Get
            Return _SignificantDigits
        End Get
    End Property

#Region " Settings "

    Private Function createSettingsKey(ByVal prop As String) As String
        ' For example, ID "R1" yields "WiderstandR1_vorhanden" and "WiderstandR1_Widerstand". IDs
        ' must be unique, or instances share stored values.
        Return "Widerstand" & _ID & "_" & prop
    End Function

    ''' <summary>
    ''' Reloading goes through the public setters, so it writes the values straight back to settings
    ''' and fires events only on real changes. Any exception is swallowed; if reading Vorhanden
    ''' fails, Widerstand is not reloaded.
    ''' </summary>
    Private Sub onSettingsChanged()
        Try
            Vorhanden = Settings.Bool(createSettingsKey("vorhanden"))
            Widerstand = Settings.Dbl(createSettingsKey("Widerstand"))
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
