' Draws the supplementary equipotential bonding link of a consumer, either connected or broken,
' for single- or three-phase loads. Init takes the consumer, the breaker model and the related
' R_ZPA control. RunTimeDisplay copies the consumer type and breaker state into the control, and
' Display sets the opacities. A breaker change refreshes both this control and R_ZPA.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports KFI
Public Class PE_ZPA

    Public Shared VerbrauchertypProperty As DependencyProperty = DependencyProperty.Register("Verbrauchertyp", GetType(clsVerbraucherBase.enumVerbraucherTyp), GetType(PE_ZPA), New PropertyMetadata(clsVerbraucherBase.enumVerbraucherTyp.Einphasig))
    Public Property Verbrauchertyp As clsVerbraucherBase.enumVerbraucherTyp
        Get
            Return CInt(GetValue(VerbrauchertypProperty))
        End Get
        Set(value As clsVerbraucherBase.enumVerbraucherTyp)
            SetValue(VerbrauchertypProperty, value)
            Display()
        End Set
    End Property

    Public Property Unterbrochen As Boolean
        Get
            Return myUnterbrecher.Unterbrochen
        End Get
        Set(value As Boolean)
            myUnterbrecher.Unterbrochen = value
            Display()
        End Set
    End Property

    Dim Verbraucher As clsVerbraucher
    Dim Unterbrecher As clsUnterbrecher
    Dim R_ZPA As R_ZPA
    ''' <summary>
    ''' All three arguments must be set, because RunTimeDisplay and OnValueChanged dereference them
    ''' without checks.
    ''' </summary>
    Public Sub Init(Verbraucher As clsVerbraucher, Unterbrecher As clsUnterbrecher, R_ZPA As R_ZPA)
        Me.Verbraucher = Verbraucher
        Me.Unterbrecher = Unterbrecher
        Me.R_ZPA = R_ZPA

        AddHandler Unterbrecher.ValueChanged, AddressOf OnValueChanged
        RunTimeDisplay()
    End Sub

    Public Sub RunTimeDisplay()
        Verbrauchertyp = Verbraucher.Typ
        Unterbrochen = Unterbrecher.unterbrochen
        Display()
    End Sub

    Private Sub Display()
        Try
            ' A broken link hides verbundenCanvas as a whole and leaves the phase children as they
            ' were. A connected Dreiphasig consumer gives verbundenCanvas 1, einphasig_verbunden 0
            ' and dreiphasig_verbunden 1.
            If Unterbrochen Then
                verbundenCanvas.Opacity = 0
            Else
                verbundenCanvas.Opacity = 1
                Select Case Verbrauchertyp
                    Case clsVerbraucherBase.enumVerbraucherTyp.Einphasig
                        dreiphasig_verbunden.Opacity = 0
                        einphasig_verbunden.Opacity = 1
                    Case clsVerbraucherBase.enumVerbraucherTyp.Dreiphasig
                        einphasig_verbunden.Opacity = 0
                        dreiphasig_verbunden.Opacity = 1
                End Select

            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub Potenzialausgleich_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles MyBase.MouseLeftButtonDown
        Unterbrecher.unterbrochen = Not Unterbrecher.unterbrochen
        RunTimeDisplay()
    End Sub

    Public Sub OnValueChanged()
        RunTimeDisplay()
        ' R_ZPA is refreshed only here, when ValueChanged arrives. The click handler itself
        ' redraws only this control.
        Me.R_ZPA.RunTimeDisplay()
    End Sub
    Private Sub Me_LayoutUpdated(sender As Object, e As System.EventArgs) Handles MyBase.LayoutUpdated
        ' At run time, layout passes do nothing here; only the designer redraws, since it has no
        ' models to read.
        If DesignerProperties.GetIsInDesignMode(Me) Then Display()
    End Sub

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If DesignerProperties.GetIsInDesignMode(Me) Then Return
        RunTimeDisplay()
    End Sub

End Class
