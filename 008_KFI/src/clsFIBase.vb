' Abstract base for a residual-current device model: it holds the rated tripping current Strom_IdN
' and whether the device is present, and derives a switch-off time for a given fault current. Each
' setter raises ValueChanged and then calls the derived UpdateSystem, but only when the value
' actually changes. Derived classes raise the same event through MyValueChanged. Ausschaltzeit
' returns -1 when the device never switches off, and clsWirkungsbereich.GetBereich treats -1 as
' the no-switch-off case.
Imports WPFControls


Public MustInherit Class clsFIBase
    Public Enum enmFIAbschaltzeit
        unbekannt
        Kennlinie
        unendlich
        sofort
        ' Name the callers use for "never switches off"
        Keine = unendlich
    End Enum


    Public Event ValueChanged()

    ''' <summary>
    ''' NaN differs from every value, even from NaN, so the constructor's assignment of Strom_IdN
    ''' always counts as a change. It therefore always raises ValueChanged and calls UpdateSystem,
    ''' whatever value Vorhanden was given before it.
    ''' </summary>
    Private _Strom_IdN As Double = Double.NaN
    Private _Vorhanden As Boolean

    Public Sub New(Strom_IdN As Double, Vorhanden As Boolean)

        Me.Vorhanden = Vorhanden
        Me.Strom_IdN = Strom_IdN
    End Sub

    Public Property Strom_IdN As Double
        Get
            Return _Strom_IdN
        End Get
        Set(value As Double)
            If value <> _Strom_IdN Then
                _Strom_IdN = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property

    Public Property Vorhanden As Boolean
        Get
            Return _Vorhanden
        End Get
        Set(value As Boolean)
            If value <> _Vorhanden Then
                _Vorhanden = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property

    ''' <summary>
    ''' VB lets only the declaring class raise its event, so derived classes call this to raise
    ''' ValueChanged.
    ''' </summary>
    Protected Sub MyValueChanged()
        RaiseEvent ValueChanged()
    End Sub

    ''' <summary>
    ''' An absent device, or I_F below Strom_IdN, gives -1 and unendlich. Otherwise the result is
    ''' 0.04, with sofort above 0.3 and Kennlinie from Strom_IdN up to 0.3. For example, Strom_IdN
    ''' 0.03 and I_F 0.1 give Kennlinie and 0.04.
    ''' </summary>
    Public Overridable Function Ausschaltzeit(I_F As Double, ByRef Abschaltzeit As enmFIAbschaltzeit) As Double


        If Vorhanden Then
            If I_F < Strom_IdN Then
                Abschaltzeit = enmFIAbschaltzeit.unendlich
                Return -1
            Else
                If I_F > 300.0 / 1000.0 Then
                    Abschaltzeit = enmFIAbschaltzeit.sofort
                Else
                    Abschaltzeit = enmFIAbschaltzeit.Kennlinie
                End If
                Return 40.0 / 1000
            End If

        Else
            Abschaltzeit = enmFIAbschaltzeit.unendlich
            Return -1
        End If
    End Function
#Region "Settings"

    Protected Overridable Sub onSettingsChanged()
        Try

        Catch ex As Exception

        End Try
    End Sub

#End Region

    Protected MustOverride Sub UpdateSystem()
End Class
