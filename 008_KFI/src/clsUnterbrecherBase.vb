' Abstract base for a switch that is either interrupted or closed. Every assignment saves the
' single unterbrochen flag to Settings under "Unterbrecher", the ID and "_unterbrochen". A real
' change raises ValueChanged and calls UpdateSystem, and the flag is reloaded when Settings raises
' SettingsLoaded.
Imports WPFControls

Public MustInherit Class clsUnterbrecherBase

    Public Event ValueChanged()

    ''' <summary>
    ''' The field starts False, so the constructor's assignment runs the derived UpdateSystem only
    ''' when the initial value is True.
    ''' </summary>
    Public Sub New(ID As String, unterbrochen As Boolean)
        _ID = ID
        Me.unterbrochen = unterbrochen
        AddHandler Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub
    Private _ID As String
    Private ReadOnly Property ID As String
        Get
            Return _ID
        End Get
    End Property
    Private _unterbrochen As Boolean
    Public Property unterbrochen() As Boolean
        Get
            Return _unterbrochen
        End Get
        Set(value As Boolean)
            Settings.Bool(createSettingsKey("unterbrochen")) = value
            If value <> _unterbrochen Then
                _unterbrochen = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property
    Private Function createSettingsKey(prop As String) As String
        Return "Unterbrecher" & ID & "_" & prop
    End Function

    Private Sub onSettingsChanged()
        Try
            unterbrochen = Settings.Bool(createSettingsKey("unterbrochen"))
        Catch ex As Exception

        End Try
    End Sub
    Protected MustOverride Sub UpdateSystem()
End Class
