' Abstract base for a conductor run whose resistance follows from its length and cross-section,
' looked up in the cross-section list of a clsQuerschnitteService. Every assignment to
' Querschnitt, Laenge or PE_PEN_Reduziert writes the value to Settings under a key built from the
' instance ID. A real change also raises ValueChanged and calls UpdateSystem, and all three values
' are read back when Settings raises SettingsLoaded. Widerstand and Widerstand_PE are computed on
' each read and return NaN when the cross-section is not listed or the lookup throws. The two
' clsUnterbrecherBase references are only stored and exposed.
Imports WPFControls
Imports Querschnitte

Public MustInherit Class clsImpedanzBase


    Public Event ValueChanged()

    ''' <summary>
    ''' The service and breaker fields are assigned before the three property setters, because each
    ''' setter can call the derived UpdateSystem, which then runs during base construction, before
    ''' the derived constructor body. The handler is added last, so construction writes the initial
    ''' values to Settings rather than reading them.
    ''' </summary>
    Public Sub New(ID As String, Querschnitt As Double, Laenge As Double, PE_PEN_Reduziert_VisInit As Boolean, PE_PEN_Reduziert_ValueInit As Boolean, Titel2 As String, QuerschnitteService As Querschnitte.clsQuerschnitteService, Unterbrecher As clsUnterbrecherBase, Unterbrecher_PE As clsUnterbrecherBase)
        _ID = ID
        _PE_PEN_Reduziert_Visible = PE_PEN_Reduziert_VisInit
        _Titel2 = Titel2
        _Unterbrecher = Unterbrecher
        _Unterbrecher_PE = Unterbrecher_PE
        _QuerschnitteService = QuerschnitteService
        Me.Laenge = Laenge
        Me.Querschnitt = Querschnitt
        Me.PE_PEN_Reduziert = PE_PEN_Reduziert_ValueInit
        AddHandler Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub
    Private _ID As String
    Private ReadOnly Property ID As String
        Get
            Return _ID
        End Get
    End Property
#Region "Eigenschaften"
    Public ReadOnly Property QuerschnitteService As clsQuerschnitteService
        Get
            Return _QuerschnitteService
        End Get
    End Property
    Private _QuerschnitteService As clsQuerschnitteService
    Public ReadOnly Property Unterbrecher As clsUnterbrecherBase
        Get
            Return _Unterbrecher
        End Get
    End Property
    Private _Unterbrecher As clsUnterbrecherBase
    Public ReadOnly Property Unterbrecher_PE As clsUnterbrecherBase
        Get
            Return _Unterbrecher_PE
        End Get
    End Property
    Private _Unterbrecher_PE As clsUnterbrecherBase

    Public ReadOnly Property Titel2 As String
        Get
            Return _Titel2
        End Get
    End Property
    Private _Titel2 As String
    ''' <summary>
    ''' Length times the matched cross-section's Wirkwiderstandbelag, divided by 1000. For example,
    ''' Laenge 50 and a Wirkwiderstandbelag of 0.36 give 0.018.
    ''' </summary>
    Public ReadOnly Property Widerstand As Double
        Get
            Try

                Dim Q As clsQuerschnitt = GetQuerschnitt(Me.Querschnitt)
                If Q IsNot Nothing Then
                    Return Me.Laenge * Q.Wirkwiderstandbelag / 1000
                Else
                    Return Double.NaN
                End If
            Catch ex As Exception
                Return Double.NaN
            End Try
        End Get
    End Property
    ''' <summary>
    ''' With PE_PEN_Reduziert set, this uses the matched entry's ReduziertPE_PEN_Q with the same
    ''' division by 1000; otherwise it equals Widerstand. An unlisted cross-section gives NaN in
    ''' both cases.
    ''' </summary>
    Public ReadOnly Property Widerstand_PE As Double
        Get
            Try
                Dim Q As clsQuerschnitt = GetQuerschnitt(Me.Querschnitt)
                If Q IsNot Nothing Then
                    If Me.PE_PEN_Reduziert Then
                        Return Me.Laenge * Q.ReduziertPE_PEN_Q / 1000
                    Else
                        Return Widerstand
                    End If
                Else
                    Return Double.NaN
                End If
            Catch ex As Exception
                Return Double.NaN
            End Try
        End Get
    End Property
    Public Property Querschnitt() As Double
        Get
            Return _Querschnitt
        End Get
        Set(value As Double)
            ' The value is written before the change check, so Settings is updated even when the
            ' value is unchanged.
            Settings.Dbl(createSettingsKey("Querschnitt")) = value
            If value <> _Querschnitt Then
                _Querschnitt = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property
    Private _Querschnitt As Double
    Public Property Laenge() As Double
        Get
            Return _Laenge
        End Get
        Set(value As Double)
            Settings.Dbl(createSettingsKey("Laenge")) = value
            If value <> _Laenge Then
                _Laenge = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property
    Private _Laenge As Double
    Public ReadOnly Property PE_PEN_Reduziert_Visible() As Boolean
        Get
            Return _PE_PEN_Reduziert_Visible
        End Get
    End Property
    Private _PE_PEN_Reduziert_Visible As Boolean
    Public Property PE_PEN_Reduziert() As Boolean
        Get
            Return _PE_PEN_Reduziert
        End Get
        Set(value As Boolean)
            Settings.Bool(createSettingsKey("PE_PEN_Reduziert")) = value
            If value <> _PE_PEN_Reduziert Then
                _PE_PEN_Reduziert = value
                RaiseEvent ValueChanged()
                UpdateSystem()
            End If
        End Set
    End Property
    Private _PE_PEN_Reduziert As Boolean
#End Region
#Region "Funktionen"
    ''' <summary>
    ''' For example, ID "1" and prop "Laenge" give "Impedanz1_Laenge". Distinct IDs keep instances
    ''' from overwriting each other's settings.
    ''' </summary>
    Private Function createSettingsKey(prop As String) As String
        Return "Impedanz" & ID & "_" & prop
    End Function
    ''' <summary>
    ''' A linear search with exact Double equality: a cross-section that differs from a list entry
    ''' only by rounding finds nothing, and with duplicates the first match wins.
    ''' </summary>
    Private Function GetQuerschnitt(Querschnitt As Double) As Querschnitte.clsQuerschnitt
        For Each Q As Querschnitte.clsQuerschnitt In QuerschnitteService.QuerschnitteListe
            If Q.Querschnitt = Querschnitt Then
                Return Q
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "Events"


    ''' <summary>
    ''' Loads Querschnitt, then Laenge, then PE_PEN_Reduziert. Each setter writes its value back to
    ''' Settings and may call UpdateSystem, so up to three recalculations run. An exception stops
    ''' the remaining loads, leaving the later properties at their previous values.
    ''' </summary>
    Private Sub onSettingsChanged()
        Try
            Querschnitt = Settings.Dbl(createSettingsKey("Querschnitt"))
            Laenge = Settings.Dbl(createSettingsKey("Laenge"))
            PE_PEN_Reduziert = Settings.Bool(createSettingsKey("PE_PEN_Reduziert"))
        Catch ex As Exception

        End Try
    End Sub
#End Region
    Protected MustOverride Sub UpdateSystem()
End Class
