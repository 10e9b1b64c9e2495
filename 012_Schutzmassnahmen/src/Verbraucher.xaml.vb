' Shows a consumer as a one-phase or three-phase picture and keeps the connected display elements
' in step with it. Init stores the model object and the neighbouring controls, draws once and then
' subscribes to the model's ValueChanged event. Each redraw goes through RunTimeDisplay. It copies
' the model type into the dependency property, picks the picture in Display, and then asks the
' connection, the protection device and the optional bonding, impedance and short-circuit elements
' to redraw. A left click flips the model type between one and three phases.
Imports System.Windows
Imports System.Windows.Input

Public Class Verbraucher
    Dim _Verbraucher As clsVerbraucher
    Dim VerbraucherAnschluss As RL7
    Dim Schutzorgan As Schutzorgan
    Dim Potenzialausgleich As PE_ZPA
    Dim PotenzialausgleichImpedanz As R_ZPA
    Dim Kurzschluss As KFI.Kurzschluss
    ''' <summary>
    ''' The default is Einphasig, so the one-phase picture shows until a type is set.
    ''' </summary>
    Public Shared Shadows VerbrauchertypProperty As DependencyProperty = DependencyProperty.Register("Verbrauchertyp", GetType(KFI.clsVerbraucherBase.enumVerbraucherTyp), GetType(Verbraucher),
                                                                                   New PropertyMetadata(KFI.clsVerbraucherBase.enumVerbraucherTyp.Einphasig))


    ''' <summary>
    ''' Der Verbrauchertyp, was angezeigt wird
    ''' </summary>
    Public Property Verbrauchertyp As KFI.clsVerbraucherBase.enumVerbraucherTyp
        Get
            Return GetValue(VerbrauchertypProperty)
        End Get
        Set(ByVal value As KFI.clsVerbraucherBase.enumVerbraucherTyp)
            SetValue(VerbrauchertypProperty, value)
            Display()
        End Set
    End Property


    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Initialisieren des Elements, u.a. Verdrahtung der Variablen und Elemente
    ''' </summary>
    Public Sub Init(Verbraucher As clsVerbraucher, VerbraucherAnschluss As RL7, Schutzorgan As Schutzorgan, Potenzialausgleich As PE_ZPA, PotenzialausgleichImpedanz As R_ZPA, Kurzschluss As KFI.Kurzschluss)
        Me._Verbraucher = Verbraucher
        Me.VerbraucherAnschluss = VerbraucherAnschluss
        Me.Schutzorgan = Schutzorgan
        Me.Potenzialausgleich = Potenzialausgleich
        Me.PotenzialausgleichImpedanz = PotenzialausgleichImpedanz
        Me.Kurzschluss = Kurzschluss
        RunTimeDisplay()
        ' The first redraw runs before the handler is attached. Calling Init again adds another
        ' handler, so each change would then redraw once per call.
        AddHandler Verbraucher.ValueChanged, AddressOf OnValueChanged
    End Sub

    ''' <summary>
    ''' Achten von Laufzeitvariablen und Elemente
    ''' </summary>
    Private Sub RunTimeDisplay()
        ' Needs Init first, because _Verbraucher, Schutzorgan and VerbraucherAnschluss are used
        ' without a Nothing check; only the three elements checked below may be Nothing. The
        ' setter already runs Display once.
        Verbrauchertyp = _Verbraucher.Typ
        Display()
        Schutzorgan.RunTimeDisplay()
        VerbraucherAnschluss.RunTimeDisplay()

        If Potenzialausgleich IsNot Nothing Then
            Potenzialausgleich.RunTimeDisplay()
        End If
        If PotenzialausgleichImpedanz IsNot Nothing Then
            PotenzialausgleichImpedanz.RunTimeDisplay()
        End If
        If Kurzschluss IsNot Nothing Then
            Kurzschluss.RunTimeDisplay()
        End If

    End Sub

    ''' <summary>
    ''' Anzeige der Elemente
    ''' </summary>
    Private Sub Display()
        Try
            ' Any type other than Einphasig shows the three-phase picture. The Try hides failures
            ' when the named picture elements are not available.
            If Verbrauchertyp = KFI.clsVerbraucherBase.enumVerbraucherTyp.Einphasig Then
                Verbraucher_dreiphasig.Opacity = 0
                Verbraucher_einphasig.Opacity = 1
            Else
                Verbraucher_dreiphasig.Opacity = 1
                Verbraucher_einphasig.Opacity = 0
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Verbraucher umschalten
    ''' </summary>
    Private Sub Verbraucher_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' Any value other than Einphasig becomes Einphasig, so repeated clicks alternate
        ' Einphasig, Dreiphasig, Einphasig.
        If _Verbraucher.Typ = KFI.clsVerbraucherBase.enumVerbraucherTyp.Einphasig Then
            _Verbraucher.Typ = KFI.clsVerbraucherBase.enumVerbraucherTyp.Dreiphasig
        Else
            _Verbraucher.Typ = KFI.clsVerbraucherBase.enumVerbraucherTyp.Einphasig
        End If

        ' Redraws directly. If setting _Verbraucher.Typ also raises ValueChanged, RunTimeDisplay runs twice.
        RunTimeDisplay()
    End Sub

    Private Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

End Class
