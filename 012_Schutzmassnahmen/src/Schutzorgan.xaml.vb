Imports System.Windows
Imports System.Windows.Input

Public Class Schutzorgan
    Dim _Schutzorgan As clsSchutzorgan
    Dim Verbraucher As clsVerbraucher
    Public Shared Shadows SchutzorgantypProperty As DependencyProperty = DependencyProperty.Register("Schutzorgantyp", GetType(clsSchutzorgan.enumSchutzorganTyp), GetType(Schutzorgan),
                                                                                   New PropertyMetadata(clsSchutzorgan.enumSchutzorganTyp.Leitungsschutzschalter))
    Public Shared Shadows VerbrauchertypProperty As DependencyProperty = DependencyProperty.Register("Verbrauchertyp", GetType(KFI.clsVerbraucherBase.enumVerbraucherTyp), GetType(Schutzorgan),
                                                                                   New PropertyMetadata(KFI.clsVerbraucherBase.enumVerbraucherTyp.Einphasig))
    Public Shared Shadows PhaseProperty As DependencyProperty = DependencyProperty.Register("Phase", GetType(Integer), GetType(Schutzorgan),
                                                                                   New PropertyMetadata(1))

    ''' <summary>
    ''' Der Schutzorgantyp, der angezeigt wird
    ''' </summary>
    Public Property Schutzorgantyp As clsSchutzorgan.enumSchutzorganTyp
        Get
            Return GetValue(SchutzorgantypProperty)
        End Get
        Set(ByVal value As clsSchutzorgan.enumSchutzorganTyp)
            ' Only this wrapper redraws. SetValue or a binding on the property bypasses Display.
            SetValue(SchutzorgantypProperty, value)
            Display()
        End Set
    End Property

    ''' <summary>
    ''' Der Verbrauchertyp, welches das Schutzorgan vorlagert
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

    ''' <summary>
    ''' Die Phase, welches das Schutzorgan vorlagert
    ''' </summary>
    Public Property Phase As Integer
        Get
            Return GetValue(PhaseProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(PhaseProperty, value)
            Display()
        End Set
    End Property

    ''' <summary>
    ''' Der Messwert, mit dem die Anzeige des Messwertes ausgelöst werden kann
    ''' </summary>
    Dim _MesswertAnzeige As KFI.GebundenerMesswert
    Public Property MesswertAnzeige As KFI.GebundenerMesswert
        Get
            Return _MesswertAnzeige
        End Get
        Set(ByVal value As KFI.GebundenerMesswert)
            _MesswertAnzeige = value
            If value IsNot Nothing Then
                ' The frames are linked both ways. Setting Nothing keeps the old links.
                value.MouseFrame.LinkedMouseFrame = myMouseFrame
                myMouseFrame.LinkedMouseFrame = value.MouseFrame
            End If
        End Set
    End Property

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    

    ''' <summary>
    ''' Initialisiere das Element
    ''' </summary>
    Public Sub Init(Schutzorgan As clsSchutzorgan, Verbraucher As clsVerbraucher)
        _Schutzorgan = Schutzorgan
        Me.Verbraucher = Verbraucher
        RunTimeDisplay()
        ' Each call to Init adds another handler, so Init should run once per element.
        AddHandler Schutzorgan.ValueChanged, AddressOf OnValueChanged
    End Sub

    Public Sub RunTimeDisplay()
        ' Needs Init first, because Verbraucher and _Schutzorgan must be set. Each setter already calls
        ' Display.
        Verbrauchertyp = Me.Verbraucher.Typ
        Schutzorgantyp = _Schutzorgan.Typ
        Display()
    End Sub


    ''' <summary>
    ''' Zeige das Element an
    ''' </summary>
    Private Sub Display()
        Try
            Select Case Verbrauchertyp
                Case KFI.clsVerbraucherBase.enumVerbraucherTyp.Einphasig
                    Select Case Phase
                        Case 1
                            Phase1.Opacity = 1
                            Phase2.Opacity = 0
                            Phase3.Opacity = 0
                        Case 2
                            Phase1.Opacity = 0
                            Phase2.Opacity = 1
                            Phase3.Opacity = 0
                        Case 3
                            Phase1.Opacity = 0
                            Phase2.Opacity = 0
                            Phase3.Opacity = 1
                        ' Phase values outside 1 to 3 leave all three opacities as they were.
                        Case Else

                    End Select
                Case KFI.clsVerbraucherBase.enumVerbraucherTyp.Dreiphasig
                    Phase1.Opacity = 1
                    Phase2.Opacity = 1
                    Phase3.Opacity = 1

            End Select


            ' All three get the type, even hidden ones, so switching to Dreiphasig needs no
            ' further update.
            OrganPhase1.Schutzorgantyp = Schutzorgantyp
            OrganPhase2.Schutzorgantyp = Schutzorgantyp
            OrganPhase3.Schutzorgantyp = Schutzorgantyp


            If MesswertAnzeige IsNot Nothing Then
                Try
                    ' The inner Try keeps the phase and type display intact when _Schutzorgan is Nothing, as
                    ' in the designer, or when Anzeige fails. The old text then stays.
                    MesswertAnzeige.ValueString = _Schutzorgan.Anzeige
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Umschalten der Netzverbindung
    ''' </summary>
    Private Sub Schutzorgan_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' Cycles Leistungsschalter, Leitungsschutzschalter, NHSicherung, then back. Any other type
        ' stays unchanged. Nothing is redrawn here, so the display follows only if setting _Schutzorgan.Typ
        ' raises ValueChanged.
        Select Case _Schutzorgan.Typ
            Case clsSchutzorgan.enumSchutzorganTyp.Leistungsschalter
                _Schutzorgan.Typ = clsSchutzorgan.enumSchutzorganTyp.Leitungsschutzschalter
            Case clsSchutzorgan.enumSchutzorganTyp.Leitungsschutzschalter
                _Schutzorgan.Typ = clsSchutzorgan.enumSchutzorganTyp.NHSicherung
            Case clsSchutzorgan.enumSchutzorganTyp.NHSicherung
                _Schutzorgan.Typ = clsSchutzorgan.enumSchutzorganTyp.Leistungsschalter
        End Select
    End Sub

    ''' <summary>
    ''' Wird aufgerufen, wenn sich ein Wert geändert hat
    ''' </summary>
    Public Sub OnValueChanged()
        RunTimeDisplay()
    End Sub

    ''' <summary>
    ''' LayoutUpdated fires often, so Display runs here only in the designer, where Init is never
    ''' called. At runtime Loaded, Init and ValueChanged drive the redraw.
    ''' </summary>
    Private Sub Me_LayoutUpdated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.LayoutUpdated
        If ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Display()
        End If
    End Sub


    Private Sub Me_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        If Not ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            ' If Loaded fires before Init, Verbraucher and _Schutzorgan are still Nothing.
            RunTimeDisplay()
        End If
    End Sub

End Class
