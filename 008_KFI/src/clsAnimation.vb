' Holds an on/off animation mode kept in step with the Settings store, along with two public
' threshold values. Modus writes through to Settings and reloads from it whenever SettingsLoaded
' fires.
Imports WPFControls

Public Class clsAnimation
    Implements System.ComponentModel.INotifyPropertyChanged

    Public StromSchwelle As Double = 0.001
    Public StarkStromSchwelle As Double = 0.1

    Private _Modus As Boolean = True
    Public Property Modus() As Boolean
        Get
            Return _Modus
        End Get
        Set(ByVal value As Boolean)
            Settings.Bool("Animationsmodus") = value
            ' Settings is written even when the value is unchanged, but PropertyChanged, named
            ' "Animationsmodus", fires only on a real change.
            If value <> _Modus Then
                _Modus = value
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Animationsmodus"))
            End If
        End Set
    End Property

    Public Sub New()
        ' Because _Modus already starts True, this stores True in Settings without raising
        ' PropertyChanged.
        Modus = True
        AddHandler Settings.SettingsLoaded, AddressOf onSettingsChanged
    End Sub

    Private Sub onSettingsChanged()
        Try
            Modus = Settings.Bool("Animationsmodus")
        Catch ex As Exception
        End Try
    End Sub

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
