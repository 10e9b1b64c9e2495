' Abstract base for the body-contact state: a selected contact index and a body resistance held in
' a clsWiderstandBase, plus an animation step that is never saved. The index and resistance are
' persisted under fixed Settings keys and reloaded on SettingsLoaded. Because the keys carry no
' ID, every instance reads and writes the same two settings.
Imports WPFControls
Public MustInherit Class clsKoerperkontaktBase
    Public Event ValueChanged()

    Public Sub New(SelectedIndex As Integer, Widerstand As clsWiderstandBase)
        Me.SelectedIndex = SelectedIndex
        _Widerstand = Widerstand
        AddHandler Settings.SettingsLoaded, AddressOf onSettingsChanged

    End Sub

    Private _SelectedIndex As Integer
    Private _Widerstand As clsWiderstandBase
    Private _AnimationsStufe As Integer = -1

    ''' <summary>
    ''' Storage is delegated to the clsWiderstandBase passed in, so the value is shared with any
    ''' other holder of that object. Like SelectedIndex, the setter raises ValueChanged but does not
    ''' call UpdateSystem.
    ''' </summary>
    Public Property Koerperwiderstand() As Double
        Get
            Return _Widerstand.Widerstand
        End Get
        Set(value As Double)
            Settings.Dbl("Koerperkontakt_Koerperwiderstand") = value
            If value <> _Widerstand.Widerstand Then
                _Widerstand.Widerstand = value
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property
    Public Property SelectedIndex() As Integer
        Get
            Return _SelectedIndex
        End Get
        Set(value As Integer)
            Settings.Int("Koerperkontakt_SelectedIndex") = value
            If value <> _SelectedIndex Then
                _SelectedIndex = value
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Raises ValueChanged on every assignment, even an unchanged one. The value is never saved,
    ''' and -1 is its start value.
    ''' </summary>
    Public Property AnimationsStufe() As Integer
        Get
            Return _AnimationsStufe
        End Get
        Set(value As Integer)
            _AnimationsStufe = value
            RaiseEvent ValueChanged()
        End Set
    End Property
    Public ReadOnly Property WiderstandBase() As clsWiderstandBase
        Get
            Return _Widerstand
        End Get
    End Property


    ''' <summary>
    ''' SelectedIndex is loaded before Koerperwiderstand, so a failure in the first skips the
    ''' second.
    ''' </summary>
    Private Sub onSettingsChanged()
        Try
            Me.SelectedIndex = Settings.Int("Koerperkontakt_SelectedIndex")
            Me.Koerperwiderstand = Settings.Dbl("Koerperkontakt_Koerperwiderstand")

        Catch ex As Exception

        End Try

    End Sub

    Protected MustOverride Sub UpdateSystem()

End Class
