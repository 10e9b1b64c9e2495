' Models a load by its type (single- or three-phase) and its power. The Typ and Leistung setters
' store their values under "Verbraucher<ID>_<property>" and raise ValueChanged and UpdateSystem
' only when the value changes. A settings load restores only Typ.
Imports InstromKernel

Public MustInherit Class clsVerbraucherBase

    Public Enum enumVerbraucherTyp
        dreiphasig
        einphasig
    End Enum

    Public Event ValueChanged()

    Public Sub New(ByVal ID As String, ByVal Typ As enumVerbraucherTyp, Leistung As Double, Titel2 As String)
        _ID = ID
        ' Typ goes through its setter, so it is written to the settings. Because _Typ starts as
        ' dreiphasig (0), building a three-phase consumer raises no event.
        Me.Typ = Typ
        _Titel2 = Titel2
        ' Power is assigned to the field directly, so it is neither stored in the settings nor
        ' triggers an update during construction.
        _Leistung = Leistung
        AddHandler WPFControls.Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub

    Protected MustOverride Sub UpdateSystem()


    Private _ID As String
    Private ReadOnly Property ID() As String
        Get
            Return _ID
        End Get
    End Property

    Private _Typ As enumVerbraucherTyp
    Public Property Typ() As enumVerbraucherTyp
        Get
            Return _Typ
        End Get
        Set(ByVal value As enumVerbraucherTyp)
            ' The enum is stored as an integer: dreiphasig is 0 and einphasig is 1.
            WPFControls.Settings.Int(createSettingsKey("Typ")) = CInt(value)
            If value <> _Typ Then
                _Typ = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property

    Private _Titel2 As String
    Public ReadOnly Property Titel2() As String
        Get
            Return _Titel2
        End Get
    End Property

    Private _Leistung As Double
    Public Property Leistung() As Double
        Get
            Return _Leistung
        End Get
        Set(ByVal value As Double)
            WPFControls.Settings.Dbl(createSettingsKey("Leistung")) = value
            If value <> _Leistung Then
                _Leistung = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property

    Private Function createSettingsKey(ByVal prop As String) As String
        Return ("Verbraucher" & ID & "_" & prop)
    End Function

    Private Sub onSettingsChanged()
        ' A failure reading the key is swallowed and the current type is kept.
        Try : Typ = CType(WPFControls.Settings.Int(createSettingsKey("Typ")), enumVerbraucherTyp) : Catch : End Try
    End Sub

End Class
