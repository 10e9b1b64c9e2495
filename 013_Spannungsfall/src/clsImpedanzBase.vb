' Models one cable run by its cross-section, length, material and a flag for a reduced PE/PEN
' conductor. Each setter writes the value to WPFControls.Settings under "Impedanz<ID>_<property>".
' Only when the value actually changes does it raise ValueChanged and call UpdateSystem, which
' subclasses provide. Resistances are derived when read, from length, cross-section and the
' cross-section table of the shared service. When settings are loaded, onSettingsChanged reads the
' stored values back through the same setters.
Imports Querschnitte
Imports System.ComponentModel
Imports InstromKernel
Imports WPFControls

Public MustInherit Class clsImpedanzBase

    Public Event ValueChanged()

    Public Sub New(ByVal ID As String, Querschnitt As Double, Laenge As Double, PE_PEN_Reduziert_VisInit As Boolean, PE_PEN_Reduziert_ValueInit As Boolean, Titel2 As String, QuerschnitteService As clsQuerschnitteService, Material As String)
        ' _ID and the service must be set before the property assignments below, because every
        ' setter builds its settings key from ID.
        _ID = ID
        _PE_PEN_Reduziert_Visible = PE_PEN_Reduziert_VisInit
        _Titel2 = Titel2
        _QuerschnitteService = QuerschnitteService
        _Material = Material
        ' The backing fields start at 0 and False, so an initial value equal to these writes the
        ' setting but raises no event.
        Me.Laenge = Laenge
        Me.Querschnitt = Querschnitt
        Me.PE_PEN_Reduziert = PE_PEN_Reduziert_ValueInit
        ' After each settings load the stored values replace the constructor defaults.
        AddHandler WPFControls.Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub

    Protected MustOverride Sub UpdateSystem()

    Private _ID As String
    Private ReadOnly Property ID() As String
        Get
            Return _ID
        End Get
    End Property

    Private _QuerschnitteService As clsQuerschnitteService
    Public ReadOnly Property QuerschnitteService() As Querschnitte.clsQuerschnitteService
        Get
            Return _QuerschnitteService
        End Get
    End Property

    Private _Titel2 As String
    Public ReadOnly Property Titel2() As String
        Get
            Return _Titel2
        End Get
    End Property

    Public ReadOnly Property Widerstand() As Double
        Get
            Try
                Dim dQuerschnitt As clsQuerschnitt = GetQuerschnitt(Querschnitt)

                Dim value As Double
                ' The match is exact and case-sensitive. Any other material, Nothing included,
                ' uses 35. For R1, 10 / (56 * 16) = 10 / 896 ≈ 0.0112. Double division means a
                ' cross-section of 0 gives Infinity, or NaN when the length is also 0, rather than
                ' an exception.
                If Material = "Kupfer" Then
                    value = Laenge / (56 * Querschnitt)
                Else
                    value = Laenge / (35 * Querschnitt)
                End If
                Return value
            Catch ex As Exception
                Return Double.NaN
            End Try
        End Get
    End Property

    Public ReadOnly Property Widerstand_PE() As Double
        Get
            Try
                Dim value As Double
                Dim dQuerschnitt As clsQuerschnitt = GetQuerschnitt(Querschnitt)

                ' The PE value needs the cross-section to be present in the service's list. If it
                ' is not, the result is NaN. Without reduction it equals Widerstand.
                If Not dQuerschnitt Is Nothing Then
                    If PE_PEN_Reduziert Then
                        value = Laenge * dQuerschnitt.ReduziertPE_PEN_Q / 1000
                    Else
                        value = Widerstand
                    End If
                Else
                    value = Double.NaN
                End If

                Return value
            Catch ex As Exception
                Return Double.NaN
            End Try
        End Get
    End Property

    Private _Querschnitt As Double
    Public Property Querschnitt() As Double
        Get
            Return _Querschnitt
        End Get
        Set(ByVal value As Double)
            ' The setting is written before the change check, so every assignment is stored, even
            ' one that repeats the current value.
            WPFControls.Settings.Dbl(createSettingsKey("Querschnitt")) = value
            ' The check keeps equal assignments, such as a settings reload with unchanged values,
            ' from raising events or starting a recalculation.
            If value <> _Querschnitt Then
                _Querschnitt = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property

    Private _Laenge As Double
    Public Property Laenge() As Double
        Get
            Return (_Laenge)
        End Get
        Set(ByVal value As Double)
            WPFControls.Settings.Dbl(createSettingsKey("Laenge")) = value
            If value <> _Laenge Then
                _Laenge = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property

    Private _Material As String
    Public Property Material() As String
        Get
            Return _Material
        End Get
        Set(ByVal value As String)
            WPFControls.Settings.Str(createSettingsKey("Material")) = value
            If value <> _Material Then
                _Material = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property

    Private _PE_PEN_Reduziert_Visible As Boolean
    Public ReadOnly Property PE_PEN_Reduziert_Visible() As Boolean
        Get
            Return _PE_PEN_Reduziert_Visible
        End Get
    End Property

    Private _PE_PEN_Reduziert As Boolean
    Public Property PE_PEN_Reduziert() As Boolean
        Get
            Return _PE_PEN_Reduziert
        End Get
        Set(ByVal value As Boolean)
            WPFControls.Settings.Bool(createSettingsKey("PE_PEN_Reduziert")) = value
            If value <> _PE_PEN_Reduziert Then
                _PE_PEN_Reduziert = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property

    Private Function createSettingsKey(ByVal prop As String) As String
        ' E.g. ID "R1" and "Laenge" give "ImpedanzR1_Laenge".
        Return ("Impedanz" & ID & "_" & prop)
    End Function

    Private Function GetQuerschnitt(ByVal Querschnitt As Double) As clsQuerschnitt

        For Each Q As clsQuerschnitt In QuerschnitteService.QuerschnitteListe
            ' This is an exact Double comparison. A value like 1.5 must match a list entry
            ' exactly, and the first match is returned.
            If Q.Querschnitt = Querschnitt Then
                Return Q
            End If
        Next

        Return Nothing
    End Function

    Private Sub onSettingsChanged()
        ' Each property has its own Try, so a missing or unreadable key skips only that property.
        ' Each setter also writes the loaded value back to the settings.
        Try : Querschnitt = WPFControls.Settings.Dbl(createSettingsKey("Querschnitt")) : Catch : End Try
        Try : Laenge = WPFControls.Settings.Dbl(createSettingsKey("Laenge")) : Catch : End Try
        Try : Material = WPFControls.Settings.Str(createSettingsKey("Material")) : Catch : End Try
        Try : PE_PEN_Reduziert = WPFControls.Settings.Bool(createSettingsKey("PE_PEN_Reduziert")) : Catch : End Try
    End Sub

End Class
