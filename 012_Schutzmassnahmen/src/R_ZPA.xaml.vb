' Shows highlight polygons for a single-phase or three-phase circuit over a linked measurement
' display, and hides that display while the impedance's PE interrupter is open. Init stores the
' consumer and impedance, refreshes once, subscribes to ValueChanged and colours both polygons
' with the display's selected background. Hovering a polygon marks the polygon and the display's
' mouse frame together, but only while the PE path is closed. Leaving the polygon clears both
' marks.
Imports System.Windows
Imports System.Windows.Controls
Imports WPFControls
Imports KFI
Imports System.Windows.Media
Imports System.ComponentModel
Imports System.Windows.Markup

Partial Public Class R_ZPA
    Inherits UserControl

    Private Impedanz As clsImpedanz
    Private Verbraucher As clsVerbraucher
    Public Property MesswertAnzeige As GebundenerMesswert

    ''' <summary>
    ''' MesswertAnzeige has to be set before Init. Otherwise the polygons keep their XAML fill,
    ''' because the colour is copied only here.
    ''' </summary>
    Public Sub Init(Verbraucher As clsVerbraucher, Impedanz As clsImpedanz)
        Me.Verbraucher = Verbraucher
        Me.Impedanz = Impedanz
        RunTimeDisplay()
        AddHandler Impedanz.ValueChanged, AddressOf OnValueChanged
        Try
            If MesswertAnzeige IsNot Nothing Then
                Try
                    einphasig_Polygon.Fill = New SolidColorBrush(MesswertAnzeige.SelectedBackground)
                    dreiphasig_Polygon.Fill = einphasig_Polygon.Fill
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub RunTimeDisplay()
        ' Unlike RL7, setting Verbrauchertyp here does not redraw anything. Mark reads the type
        ' later to pick the polygon.
        If Verbraucher IsNot Nothing Then
            Verbrauchertyp = Verbraucher.Typ
        End If
        ' Every refresh clears any hover highlight, so a value change while the mouse is over a
        ' polygon removes the mark.
        einphasig_Polygon.Opacity = 0
        dreiphasig_Polygon.Opacity = 0
        Try
            If MesswertAnzeige IsNot Nothing Then
                Try
                    ' An open PE interrupter hides the display and makes it ignore the mouse.
                    ' Otherwise the display is shown and gets the current title and resistance.
                    If Impedanz.Unterbrecher_PE.unterbrochen = True Then
                        MesswertAnzeige.Opacity = 0
                        MesswertAnzeige.IsHitTestVisible = False
                    Else
                        MesswertAnzeige.Opacity = 1
                        MesswertAnzeige.IsHitTestVisible = True
                        MesswertAnzeige.K2 = Impedanz.Titel2
                        MesswertAnzeige.Value = Impedanz.Widerstand

                    End If

                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Mark()
        If Verbrauchertyp = clsVerbraucher.enumVerbraucherTyp.einphasig Then
            einphasig_Polygon.Opacity = 1
            dreiphasig_Polygon.Opacity = 0
        Else
            einphasig_Polygon.Opacity = 0
            dreiphasig_Polygon.Opacity = 1
        End If
    End Sub

    Public Sub Unmark()
        einphasig_Polygon.Opacity = 0
        dreiphasig_Polygon.Opacity = 0
    End Sub

    Private Sub Polygon_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles dreiphasig_Polygon.MouseLeave, einphasig_Polygon.MouseLeave
        Unmark()
        If MesswertAnzeige IsNot Nothing Then MesswertAnzeige.MouseFrame.Unmark()
    End Sub

    Private Sub Polygon_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles dreiphasig_Polygon.MouseEnter, einphasig_Polygon.MouseEnter
        ' Each link in the chain is checked for Nothing, so hovering before Init, or with no
        ' interrupter, marks nothing.
        If Impedanz IsNot Nothing AndAlso Impedanz.Unterbrecher_PE IsNot Nothing AndAlso Not Impedanz.Unterbrecher_PE.unterbrochen Then
            Mark()
            If MesswertAnzeige IsNot Nothing Then MesswertAnzeige.MouseFrame.Mark()
        End If
    End Sub

    Public Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Not DesignerProperties.GetIsInDesignMode(Me) Then
            RunTimeDisplay()
        End If
    End Sub

    ''' <summary>
    ''' This property has no setter side effect. It only stores the type that Mark uses.
    ''' </summary>
    Public Property Verbrauchertyp As KFI.clsVerbraucherBase.enumVerbraucherTyp
        Get
            Return GetValue(VerbrauchertypProperty)
        End Get
        Set(value As KFI.clsVerbraucherBase.enumVerbraucherTyp)
            SetValue(VerbrauchertypProperty, value)
        End Set
    End Property
    Public Shared VerbrauchertypProperty As DependencyProperty = _
        DependencyProperty.Register("Verbrauchertyp", GetType(KFI.clsVerbraucherBase.enumVerbraucherTyp), GetType(R_ZPA), _
            New PropertyMetadata(clsVerbraucher.enumVerbraucherTyp.einphasig))

End Class
