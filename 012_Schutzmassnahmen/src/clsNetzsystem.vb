''' <summary>
''' Holds the earthing-system type (TN, TT or IT), persisted under the settings key "Netzsystem" and
''' restored when settings load. The setter always stores the value, but raises ValueChanged and
''' calls clsMain.UpdateSystem only on an actual change.
''' </summary>
Public Class clsNetzsystem
    Private _Typ As enumTyp
    Public Enum enumTyp
        ''' <summary>
        ''' The implicit values are TN = 0, TT = 1 and IT = 2. They are stored as integers, so
        ''' reordering the members changes the meaning of saved settings.
        ''' </summary>
        TN
        TT
        IT
    End Enum

    Public Delegate Sub ValueChangedEventHandler()
    Public Event ValueChanged As ValueChangedEventHandler

    Public Sub New(ByVal Typ As enumTyp)
        Me.Typ = Typ
        AddHandler WPFControls.Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub
    Public Property Typ() As enumTyp
        Get
            Typ = _Typ
        End Get
        Set(ByVal value As enumTyp)
            ' Stored before the comparison, so assigning the same type still writes the setting.
            WPFControls.Settings.Dbl("Netzsystem") = CInt(value)
            Dim bisherTyp As enumTyp = Me._Typ
            Me._Typ = value
            ' _Typ starts at TN, so constructing with TT or IT counts as a change, while
            ' constructing with TN does not.
            If value <> bisherTyp Then
                RaiseEvent ValueChanged()
                clsMain.UpdateSystem()
            End If
        End Set
    End Property
    Private Sub onSettingsChanged()
        ' The stored integer is cast back without a range check.
        Me.Typ = CType(WPFControls.Settings.Int("Netzsystem"), enumTyp)
    End Sub
End Class
