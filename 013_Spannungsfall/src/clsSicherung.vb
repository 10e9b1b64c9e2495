' Wraps a fuse chosen by integer ID from the shared clsSchutzService. The SicherungID setter
' stores the ID in the settings and looks up a new fuse object whenever the ID differs. The
' Sicherung setter then raises ValueChanged and calls clsMain.UpdateSystem. Kennlinie builds a
' protection characteristic from the service's minimum and maximum curves and caches it per ID. A
' settings load reapplies the stored ID.
Imports Schutz
Imports InstromKernel

Public Class clsSicherung

    Public Event ValueChanged()

    Public Sub New(ByVal ID As String, ByVal SicherungID As Integer)
        _ID = ID
        Me.SicherungID = SicherungID
        AddHandler WPFControls.Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub

    Private _ID As String
    Private ReadOnly Property ID() As String
        Get
            Return _ID
        End Get
    End Property

    Private _Schutzkennlinie As clsSchutzkennlinie
    Private _SicherungID_alt As Integer
    Public ReadOnly Property Kennlinie() As clsSchutzkennlinie
        Get
            ' The cache is rebuilt when there is none yet or when the fuse ID has changed since it
            ' was built.
            If _Schutzkennlinie Is Nothing OrElse _SicherungID_alt <> SicherungID Then
                Dim SchutzService As clsSchutzService = clsSchutzService.GetInstanz
                _Schutzkennlinie = New clsSchutzkennlinie(SchutzService.Stuetzpunkte.Kennlinie_min(Sicherung), SchutzService.Stuetzpunkte.Kennlinie_max(Sicherung))
                _SicherungID_alt = SicherungID
            End If
            Return _Schutzkennlinie
        End Get
    End Property

    Private _Sicherung As Sicherung
    Public Property Sicherung() As Sicherung
        Get
            Return _Sicherung
        End Get
        Set(ByVal value As Sicherung)
            ' There is no change check, so every assignment raises ValueChanged and triggers a
            ' recalculation.
            _Sicherung = value
            RaiseEvent ValueChanged()
            clsMain.UpdateSystem()
        End Set
    End Property
    Public ReadOnly Property IBemessung() As Double
        Get
            ' These read through Sicherung, so they need a fuse to have been assigned.
            Return Sicherung.IBemessung
        End Get
    End Property

    Public ReadOnly Property Charakteristik() As String
        Get
            Return Sicherung.Charakteristik
        End Get
    End Property

    Public ReadOnly Property Anzeige() As String
        Get
            Return Sicherung.Anzeige
        End Get
    End Property

    Public Property SicherungID() As Integer
        Get
            Return Sicherung.SicherungID
        End Get
        Set(ByVal value As Integer)
            ' The ID is stored before the comparison, even when it is unchanged.
            WPFControls.Settings.Int(createSettingsKey("SicherungID")) = value
            ' On the first call from the constructor Sicherung is still Nothing, so the lookup
            ' always runs.
            If Sicherung Is Nothing OrElse value <> Sicherung.SicherungID Then
                Dim SchutzService As clsSchutzService = clsSchutzService.GetInstanz
                Sicherung = SchutzService.Sicherung(value)
            End If
        End Set
    End Property

    Private Function createSettingsKey(ByVal prop As String) As String
        ' E.g. ID "IN1" gives "SicherungIN1_SicherungID".
        Return ("Sicherung" & ID & "_" & prop)
    End Function

    Private Sub onSettingsChanged()
        ' This has no Try, so a failure while reading or applying the stored ID reaches the code
        ' that raised SettingsLoaded.
        SicherungID = WPFControls.Settings.Int(createSettingsKey("SicherungID"))
    End Sub

End Class
