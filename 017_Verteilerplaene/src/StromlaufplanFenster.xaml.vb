' A WPF window that shows a Stromlaufplan in the PlanCtrl drawing control, with a side panel of
' info lists and buttons, menus and keys that act on the current selection. The two-argument
' constructor connects the plan to the control, builds the SLP_Befehle command set and subscribes
' to the Verteilerplan's PropertyChanged. The Loaded handler binds commands and key bindings,
' copies the plan's zoom and axis state to the drawing, then draws once. After that, zoom and axis
' changes are set on the plan and reach the drawing through its PropertyChanged. Structural edits
' call UpdateSLP to recalculate the plan and redraw it.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports InstromKernel
Imports Netz_GUI
Imports Netzeditor

''' <summary>
''' Raises PropertyChanged only for IsInfoVisible; the plan's own zoom and axis state live on the
''' Stromlaufplan, not here.
''' </summary>
Public Class StromlaufplanFenster

#Region "Declarations"

    Implements INotifyPropertyChanged

    'current stromlaufplan
    Private WithEvents _SLP As Stromlaufplan

    'Projekt
    Private _Projekt As clsProjekt

    'list of commands and handlers
    Private _Befehle As SLP_Befehle

    'display info list
    Private _IsInfoVisible As Boolean = True

    'save width of info list for switching between invisible and visible
    Private _infoWidthOld As New GridLength(300)

    'Anlagenplan speichern
    Private _AnlagenplanSpeichern As VerteilerplanManager.AnlagenplanSpeichernDelegate

#End Region 'Declarations

#Region "Properties"

    Public ReadOnly Property SLP As Stromlaufplan
        Get
            Return _SLP
        End Get
    End Property

    Public ReadOnly Property Verteilerplan As Verteilerplan
        Get
            ' Reads through _SLP, so it needs an instance built with a Stromlaufplan.
            Return _SLP.Verteilerplan
        End Get
    End Property

    Public Property Selection As SLPAbstractSelection
        Get
            ' The selection is held by PlanCtrl; the window keeps no copy, so PlanCtrl raises the
            ' "Selection" change handled below.
            Return PlanCtrl.Selection
        End Get
        Set(value As SLPAbstractSelection)
            PlanCtrl.Selection = value
        End Set
    End Property

    Public Property IsInfoVisible As Boolean
        Get
            Return _IsInfoVisible
        End Get
        Set(value As Boolean)
            ' Acts only on a real change, so the info column's width is saved and restored once
            ' per toggle and listeners are not notified needlessly.
            If value <> _IsInfoVisible Then
                _IsInfoVisible = value
                updateControls()
                NotifyPropertyChanged("IsInfoVisible")
            End If
        End Set
    End Property

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Supplied from outside; when it stays Nothing the save button does nothing.
    ''' </summary>
    Public Property AnlagenplanSpeichern As VerteilerplanManager.AnlagenplanSpeichernDelegate
        Get
            Return _AnlagenplanSpeichern
        End Get
        Set(value As VerteilerplanManager.AnlagenplanSpeichernDelegate)
            _AnlagenplanSpeichern = value
        End Set
    End Property

#End Region 'Properties

#Region "Constructors"

    ''' <summary>
    ''' Leaves the plan, project and commands unset; the Loaded handler and the command methods read
    ''' them.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _SLP = Nothing
        _Projekt = Nothing
        _Befehle = Nothing
    End Sub

    Public Sub New(ByVal p As Stromlaufplan, ByVal projekt As clsProjekt)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _SLP = p
        _Projekt = projekt
        ' The control receives the plan before SLP_Befehle is built, because the commands work
        ' against this window and its selection.
        PlanCtrl.SLP = p
        _Befehle = New SLP_Befehle(p, Me)
        ' Removed again in the Closed handler.
        AddHandler Verteilerplan.PropertyChanged, AddressOf Verteilerplan_Changed
    End Sub

#End Region 'Constructors

#Region "Public Methods"

    ''' <summary>
    ''' UpdatePlan must run first, because the drawing area is sized from the PixelSize it produces;
    ''' only then is the control repainted.
    ''' </summary>
    Private Sub UpdateSLP()
        SLP.UpdatePlan()
        PlanCtrl.Drawing.AreaSize = SLP.PixelSize
        PlanCtrl.Refresh()
    End Sub

    Private Sub NotifyPropertyChanged(ByVal prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    Public Sub ShowContextMenu()
        ' CreateContextMenu may return Nothing, and then no menu opens; otherwise it opens over
        ' PlanCtrl.
        Dim ctxt As ContextMenu = _Befehle.CreateContextMenu()
        If Not IsNothing(ctxt) Then
            ctxt.PlacementTarget = PlanCtrl
            ctxt.IsOpen = True
        End If
    End Sub

    '''
    ''' Spiegelt ausgewählte Verteilung
    '''
    Public Sub AuswahlSpiegeln()
        ' Only a selected Verteilung is accepted; any other object throws.
        Dim o As clsObjekt = Selection.Objekt
        If o.ClassID <> clsDef.enmClassID.Verteilung Then
            Throw New Exception("Es ist keine Verteilung ausgewählt!")
        End If
        ' The wait cursor is cleared in Finally, so an exception from the plan cannot leave it
        ' stuck.
        Mouse.OverrideCursor = Cursors.Wait
        Try
            Dim vert As clsVerteilung = CType(o, clsVerteilung)
            ' The terminal index is 0 for an input selection and Ausgang + 1 for an output, so
            ' Ausgang 2 mirrors terminal 3. Other selection kinds mirror nothing but still redraw.
            If TypeOf Selection Is SLPEingangSelection Then
                SLP.KlemmeSpiegeln(vert, 0)
            ElseIf TypeOf Selection Is SLPAusgangSelection Then
                SLP.KlemmeSpiegeln(vert, CShort(CType(Selection, SLPAusgangSelection).Ausgang + 1))
            End If
            UpdateSLP()
            PlanCtrl.ScrollToSelection()
        Finally
            Mouse.OverrideCursor = Nothing
        End Try

    End Sub

    '''
    ''' Verschiebt ausgewählte Verteilung
    '''
    ''' <param name="nachLinks"><c>True</c>, wenn die Verteilung nach links verschoben werden soll, <c>false</c> sonst.</param>
    Public Sub AuswahlVerschieben(ByVal nachLinks As Boolean)
        ' Same checks and terminal numbering as AuswahlSpiegeln; nachLinks only selects the
        ' direction of the move.
        Dim o As clsObjekt = Selection.Objekt
        If o.ClassID <> clsDef.enmClassID.Verteilung Then
            Throw New Exception("Es ist keine Verteilung ausgewählt!")
        End If
        Mouse.OverrideCursor = Cursors.Wait
        Try
            Dim vert As clsVerteilung = CType(o, clsVerteilung)
            If TypeOf Selection Is SLPEingangSelection Then
                SLP.KlemmeVerschieben(vert, 0, nachLinks)
            ElseIf TypeOf Selection Is SLPAusgangSelection Then
                SLP.KlemmeVerschieben(vert, CShort(CType(Selection, SLPAusgangSelection).Ausgang + 1), nachLinks)
            End If
            UpdateSLP()
            PlanCtrl.ScrollToSelection()
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

#End Region 'Public Methods

#Region "Private Methods"

    ''' <summary>
    ''' Hiding first saves the current width, which may have been dragged by the user, so showing
    ''' again restores it; before the first hide it is 300.
    ''' </summary>
    Private Sub updateControls()
        If IsInfoVisible Then
            ColInfo.Width = _infoWidthOld
        Else
            _infoWidthOld = ColInfo.Width
            ColInfo.Width = New GridLength(0)
        End If
    End Sub

#End Region 'Private Methods

#Region "Events"

    '''
    ''' Initialisiert Anzeige und Befehle des Fensters
    '''
    Private Sub StromlaufplanFenster_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Everything here reads _SLP and _Befehle, so it relies on the two-argument constructor.
        Title = Anwendung.Translate("Stromlaufplan") & " - " & Verteilerplan.Bezeichnung
        PlanCtrl.Fenster = Me
        InfoListAllgemein.Title = Anwendung.Translate("Verteilerplan")
        InfoListAllgemein.EntryList = SLP.InfoAllgemein
        InfoListObjekt.Title = Anwendung.Translate("Eigenschaften")
        InfoListObjekt.EntryList = PlanCtrl.CurObjectInfo
        SpiegelnButton.Command = _Befehle.cmdAuswahlSpiegeln
        ' Both buttons share one command; the Boolean parameter alone decides left or right.
        NachLinksButton.CommandParameter = True
        NachLinksButton.Command = _Befehle.cmdAuswahlVerschieben
        NachRechtsButton.CommandParameter = False
        NachRechtsButton.Command = _Befehle.cmdAuswahlVerschieben
        _Befehle.SetKeyBindings(Me)
        ' The plan's stored zoom and axis setting are copied before the first UpdateSLP, so the
        ' first drawing already uses them.
        PlanCtrl.Drawing.ZoomFactor = SLP.ZoomFactor
        PlanCtrl.Drawing.IsAchsenVisible = SLP.IsAchsenVisible
        MenuAchsenZeigen.IsChecked = SLP.IsAchsenVisible
        UpdateSLP()
    End Sub

    '''
    ''' <c>Verteilerplan</c> geändert 
    '''
    Private Sub Verteilerplan_Changed(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Only a change of "Elemente" forces a full recalculation; other Verteilerplan properties
        ' are ignored here.
        If e.PropertyName = "Elemente" Then
            UpdateSLP()
        End If
    End Sub

    Private Sub StromlaufplanFenster_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' The Verteilerplan is reached through _SLP, so unsubscribing is skipped when there is no
        ' plan.
        If Not IsNothing(_SLP) Then
            RemoveHandler Verteilerplan.PropertyChanged, AddressOf Verteilerplan_Changed
        End If
    End Sub

    '''
    ''' Stromlaufplan geändert
    '''
    Private Sub Stromlaufplan_Changed(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _SLP.PropertyChanged
        ' Every zoom change, whether from the wheel, keys or menu, is set on the plan and reaches
        ' the drawing only through this handler.
        If e.PropertyName = "ZoomFactor" Then
            PlanCtrl.Drawing.ZoomFactor = SLP.ZoomFactor
        ElseIf e.PropertyName = "IsAchsenVisible" Then
            PlanCtrl.Drawing.IsAchsenVisible = SLP.IsAchsenVisible
        End If
    End Sub

    Private Sub AutoPosButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Mouse.OverrideCursor = Cursors.Wait
        Try
            ' Discards the current layout and recomputes it, then redraws.
            SLP.ResetPositionierung()
            UpdateSLP()
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Sub Window_PreviewMouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles Me.PreviewMouseWheel
        ' Only Ctrl plus wheel zooms; marking the event handled keeps the view from also
        ' scrolling.
        If Keyboard.IsKeyDown(Key.LeftCtrl) OrElse Keyboard.IsKeyDown(Key.RightCtrl) Then
            e.Handled = True
            ' Math.Sign gives exactly one step per wheel event, whatever the size of Delta.
            SLP.ZoomFactor += DrawArea.MOUSE_WHEEL_ZOOM_STEP * Math.Sign(e.Delta)
        End If
    End Sub

    Private Sub SpeichernButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Not IsNothing(AnlagenplanSpeichern) Then
            AnlagenplanSpeichern.Invoke()
        End If
    End Sub

    Private Sub DruckenButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Printing is done by the delegate held on the VerteilerplanManager singleton, with this
        ' plan and the project.
        VerteilerplanManager.Instance.DruckeStromlaufplan.Invoke(Verteilerplan, _Projekt)
    End Sub

    Private Sub BMKNeuZuweisenButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Redraws only when GenerateAllBMKs returns True.
        If BMK.GenerateAllBMKs(Verteilerplan.Anlagenplan) Then
            UpdateSLP()
        End If
    End Sub

    Private Sub PlanCtrl_PropertyChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles PlanCtrl.PropertyChanged
        ' A new selection changes which commands can run, so their state is refreshed.
        If e.PropertyName = "Selection" Then
            _Befehle.RefreshCommands()
        End If
    End Sub

    Private Sub GridSplitterContent_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles GridSplitterContent.MouseDoubleClick
        IsInfoVisible = Not IsInfoVisible
    End Sub

    Public Sub Me_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' Handled in the preview phase at window level, so plus and minus zoom by 0.05 before any
        ' child control sees them.
        Select Case e.Key
            Case Key.OemPlus, Key.Add
                SLP.ZoomFactor += 0.05
                e.Handled = True
            Case Key.OemMinus, Key.Subtract
                SLP.ZoomFactor -= 0.05
                e.Handled = True
        End Select
    End Sub

    Private Sub MenuStromlaufplanEigenschaften_Click(sender As Object, e As RoutedEventArgs)
        ' Opened modally with this window as owner; any change to "Elemente" redraws through
        ' Verteilerplan_Changed.
        Dim dlg As New VerteilerplanEditDlg(Verteilerplan, False) With {
            .Owner = Me
        }
        dlg.ShowDialog()
    End Sub

    Private Sub MenuStromlaufplanSchliessen_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub

    Private Sub MenuZoom_Click(sender As Object, e As RoutedEventArgs) Handles MenuZoomFenstergroesse.Click, MenuZoomFensterbreite.Click, MenuZoomFensterhoehe.Click, MenuZoomVergroessern.Click, MenuZoomVerkleinern.Click, MenuZoom50.Click, MenuZoom75.Click, MenuZoom100.Click, MenuZoom150.Click, MenuZoom200.Click, MenuZoom300.Click
        ' The Tag encodes the action. If parsing fails, TryParse sets z to 0, which means "fit
        ' window".
        Dim z As Double = 100
        Double.TryParse(DirectCast(sender, MenuItem).Tag.ToString(), z)
        ' A positive Tag is a percentage: 150 becomes a zoom of 1.5.
        If z > 0 Then
            z /= 100
            SLP.ZoomFactor = z
        Else
            Dim zw, zh As Double
            zw = PlanCtrl.Drawing.GetInputZoomFullWidth(PlanCtrl.ViewportSize.Width)
            zh = PlanCtrl.Drawing.GetInputZoomFullHeight(PlanCtrl.ViewportSize.Height)
            Select Case z
                Case 0
                    ' For "fit window" the smaller of the two fits is used, so the whole plan is
                    ' visible in both directions; for example, with zw 0.8 and zh 0.6 the zoom
                    ' becomes 0.6.
                    If zw < zh Then
                        SLP.ZoomFactor = zw
                    Else
                        SLP.ZoomFactor = zh
                    End If
                ' -1 fits the width, -2 fits the height, and -3 and -4 step by 0.05 like the plus
                ' and minus keys.
                Case -1
                    SLP.ZoomFactor = zw
                Case -2
                    SLP.ZoomFactor = zh
                Case -3
                    SLP.ZoomFactor += 0.05
                Case -4
                    SLP.ZoomFactor -= 0.05
            End Select
        End If
    End Sub

    Private Sub MenuAchsenZeigen_Click(sender As Object, e As RoutedEventArgs) Handles MenuAchsenZeigen.Click
        ' Only the plan is toggled; Stromlaufplan_Changed passes the new value to the drawing.
        SLP.IsAchsenVisible = Not SLP.IsAchsenVisible
    End Sub
#End Region 'Events

End Class
