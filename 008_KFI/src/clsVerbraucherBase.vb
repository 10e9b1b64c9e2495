' Abstract base for a load whose only state is its phase type. The type is saved in Settings as an
' integer under a key built from the ID and reloaded on SettingsLoaded. A real change raises
' ValueChanged and calls UpdateSystem.
Imports WPFControls

Public MustInherit Class clsVerbraucherBase


    ''' <summary>
    ''' dreiphasig is 0 and einphasig is 1, and the aliases share those values. Switching from
    ''' Verbraucher to Standort, for example, is therefore no change and raises nothing.
    ''' </summary>
    Public Enum enumVerbraucherTyp
        dreiphasig
        einphasig
        ' Other names the callers use: Verbraucher for the single-phase load; Standort and TN_System
        ' are the start types of loads a (single-phase) and b (three-phase)
        Verbraucher = einphasig
        Standort = einphasig
        TN_System = dreiphasig
    End Enum

    Public Event ValueChanged()

    Public Sub New(ID As String, Typ As enumVerbraucherTyp)
        _ID = ID
        ' Typ starts at dreiphasig (0), so only an einphasig start value runs UpdateSystem during
        ' construction.
        Me.Typ = Typ
        AddHandler Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub

    Private _ID As String
    Private ReadOnly Property ID As String
        Get
            Return _ID
        End Get
    End Property

    Private _Typ As enumVerbraucherTyp
    Public Property Typ() As enumVerbraucherTyp
        Get
            Return _Typ
        End Get
        Set(value As enumVerbraucherTyp)
            Settings.Int(createSettingsKey("Typ")) = CInt(value)
            If value <> _Typ Then
                _Typ = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property
    Private Function createSettingsKey(prop As String) As String
        Return "Verbraucher" & ID & "_" & prop
    End Function

    Private Sub onSettingsChanged()
        Try
            ' The stored integer is cast back to the enum. If reading or casting throws, the empty
            ' Catch keeps the current Typ.
            Typ = CType(Settings.Int(createSettingsKey("Typ")), KFI.clsVerbraucherBase.enumVerbraucherTyp)
        Catch ex As Exception

        End Try
    End Sub
    Protected MustOverride Sub UpdateSystem()
End Class
