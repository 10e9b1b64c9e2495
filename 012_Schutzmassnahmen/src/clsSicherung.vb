' Wraps one fuse selected by an integer ID from clsSchutzService. The selected ID is persisted in
' Settings under a key built from this object's ID and restored when settings are loaded. Its
' tripping characteristic is built lazily from the service's min/max support points and cached
' until the ID changes. Every replacement of the fuse raises ValueChanged and triggers
' clsMain.UpdateSystem.
Imports WPFControls
Imports Schutz

Public Class clsSicherung
    Public Event ValueChanged()

    Private _ID As String
    Private ReadOnly Property ID As String
        Get
            Return _ID
        End Get
    End Property

    Private _SchutzKennlinie As clsSchutzkennlinie
    Private _SicherungID_alt As Integer
    Public ReadOnly Property Kennlinie As clsSchutzkennlinie
        Get
            ' Rebuilt only when nothing is cached yet or when SicherungID differs from the ID at
            ' the last build. Changing the fuse to another entry with the same ID keeps the old
            ' curve.
            If _SchutzKennlinie Is Nothing OrElse _SicherungID_alt <> SicherungID Then
                With clsSchutzService.GetInstanz
                    _SchutzKennlinie = New clsSchutzkennlinie(.Stuetzpunkte.Kennlinie_min(Sicherung), .Stuetzpunkte.Kennlinie_max(Sicherung))
                End With
                _SicherungID_alt = SicherungID
            End If

            Return _SchutzKennlinie
        End Get
    End Property

    Private _Sicherung As Sicherung
    Public Property Sicherung As Sicherung
        Set(value As Sicherung)
            _Sicherung = value
            ' Raised on every assignment, even when the same object is assigned again.
            RaiseEvent ValueChanged()
            clsMain.UpdateSystem()
        End Set
        Get
            Return _Sicherung
        End Get
    End Property
    Public ReadOnly Property IBemessung As Double
        Get
            Return Sicherung.IBemessung
        End Get
    End Property
    Public ReadOnly Property Charakteristik As String
        Get
            Return Sicherung.Charakteristik
        End Get
    End Property
    ''' <summary>
    ''' Returns t_max from the characteristic for fault current I_F, or -1 when no characteristic is
    ''' available.
    ''' </summary>
    Public Function Ausschaltzeit(I_F As Double, ByRef Abschaltzeit As clsSchutzkennlinie.enmAbschaltzeit) As Double
        If Not Kennlinie Is Nothing Then
            Return Kennlinie.t_max(I_F, Abschaltzeit)
        Else
            Return -1
        End If
    End Function

    Public ReadOnly Property Anzeige As String
        Get
            Return Sicherung.Anzeige
        End Get
    End Property

    Public Property SicherungID As Integer
        Set(value As Integer)
            ' Saved on every assignment; the fuse is looked up again only when none is loaded yet
            ' or the ID actually changes.
            Settings.Int(createSettingsKey("SicherungID")) = value

            If Sicherung Is Nothing OrElse value <> Sicherung.SicherungID Then
                With clsSchutzService.GetInstanz
                    Sicherung = .Sicherung(value)
                End With
            End If
        End Set
        Get
            ' Throws if no fuse is loaded, since it reads through Sicherung.
            Return Sicherung.SicherungID
        End Get
    End Property
    Public Sub New(ID As String, SicherungID As Integer)
        MyBase.New

        ' _ID is set first because the SicherungID setter uses it for the settings key.
        _ID = ID
        Me.SicherungID = SicherungID
        AddHandler Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub
    Private Function createSettingsKey(ByVal prop As String) As String
        Return "Sicherung" & ID & "_" & prop
    End Function

    Private Sub onSettingsChanged()
        SicherungID = Settings.Int(createSettingsKey("SicherungID"))
    End Sub
End Class
