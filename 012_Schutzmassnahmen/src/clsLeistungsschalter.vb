' Circuit-breaker settings (I1, t1, I3k) persisted per ID in WPFControls.Settings, with a
' trip-time calculation for a given fault current. Each setter writes the setting first, then
' raises ValueChanged and calls clsMain.UpdateSystem only if the value changed. A SettingsLoaded
' handler reloads all three values through the same setters.
Imports WPFControls

'Klasse für die Berechnung der Ausschaltzeit des LS wenn I>I1
Public Class clsLeistungsschalter

    Private _ID As String

    Private _I1 As Double
    Private _t1 As Double
    Private _I3k As Double

    Public Sub New(ID As String, I1 As Double, t1 As Double, I3k As Double)
        Me._ID = ID
        Me.I1 = I1
        Me.t1 = t1
        Me.I3k = I3k
        ' The constructor assigns through the setters, so the settings are written immediately.
        ' Any non-zero value also triggers clsMain.UpdateSystem during construction.
        AddHandler WPFControls.Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub

    Private ReadOnly Property ID() As String
        Get
            Return _ID
        End Get
    End Property

    Public Delegate Sub ValueChangedEventHandler()
    Public Event ValueChanged As ValueChangedEventHandler

    Public Property I1() As Double
        Get
            Return _I1
        End Get
        Set(ByVal Wert As Double)
            ' Written even when unchanged, so reloading from settings writes the same value back.
            WPFControls.Settings.Dbl(createSettingsKey("I1")) = Wert
            If Wert <> _I1 Then
                _I1 = Wert
                RaiseEvent ValueChanged()
                clsMain.UpdateSystem()
            End If
        End Set
    End Property

    Public Property t1() As Double
        Get
            Return _t1
        End Get
        Set(ByVal Wert As Double)
            WPFControls.Settings.Dbl(createSettingsKey("t1")) = Wert
            If Wert <> _t1 Then
                _t1 = Wert
                RaiseEvent ValueChanged()
                clsMain.UpdateSystem()
            End If
        End Set
    End Property

    Public Property I3k() As Double
        Get
            Return _I3k
        End Get
        Set(ByVal Wert As Double)
            WPFControls.Settings.Dbl(createSettingsKey("I3k")) = Wert
            If Wert <> _I3k Then
                _I3k = Wert
                RaiseEvent ValueChanged()
                clsMain.UpdateSystem()
            End If
        End Set
    End Property

    Public ReadOnly Property Anzeige() As String
        Get
            If _I3k <= 0 Then
                ' I3k of 0 or less disables the instantaneous stage. For example, I1 = 16, t1 = 10
                ' and I3k = 0 display "16A (10s/OFF)".
                Return I1.ToString & "A (" & _t1 & "s/OFF)"
            Else
                Return I1.ToString & "A (" & _t1 & "s/" & _I3k & "x)"
            End If
        End Get
    End Property

    Private Function createSettingsKey(ByVal prop As String) As String
        ' For example, ID "Q1" and "I1" give "LeistungsschalterQ1_I1".
        Return "Leistungsschalter" & ID & "_" & prop
    End Function

    Public Function Ausschaltzeit(ByVal I_F As Double, ByRef Abschaltzeit As Schutz.clsSchutzkennlinie.enmAbschaltzeit) As Double
        ' At or below I1 there is no trip: the result is -1 with Keine.
        If I_F <= _I1 Then
            Abschaltzeit = Schutz.clsSchutzkennlinie.enmAbschaltzeit.Keine
            Return -1
        ElseIf _I3k > 0 AndAlso I_F > _I1 * _I3k Then
            Abschaltzeit = Schutz.clsSchutzkennlinie.enmAbschaltzeit.Direkt
            Return 0.04
        Else
            Abschaltzeit = Schutz.clsSchutzkennlinie.enmAbschaltzeit.Normal
            ' For example, I1 = 100, t1 = 10 and I_F = 600 give a ratio of 6, so 36 * 10 / 36 = 10
            ' s.
            Return 36 * _t1 / (I_F / _I1) ^ 2
        End If
    End Function

    Private Sub onSettingsChanged()
        ' Each assignment can call clsMain.UpdateSystem, so a reload may trigger up to three
        ' updates, in the order I1, I3k, t1.
        I1 = WPFControls.Settings.Dbl(createSettingsKey("I1"))
        I3k = WPFControls.Settings.Dbl(createSettingsKey("I3k"))
        t1 = WPFControls.Settings.Dbl(createSettingsKey("t1"))
    End Sub

End Class
