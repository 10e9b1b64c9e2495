' Shows a "no plan yet" overlay only while editing, once the plan manager is initialized, and only
' when it holds zero plans. updateControl is the single place that decides visibility. It is
' triggered by EditorModus changes, by every PropertyChanged of the manager singleton and by
' Loaded. The overlay's button is bound to the manager's new-plan command, while Cancel drops back
' to view mode.
Imports System.ComponentModel
Imports System.Windows
Imports InstromKernel
Imports System.Windows.Controls

Partial Public Class KeinPlanOverlay
	Inherits UserControl

	''' <summary>
	''' The default Ansicht keeps the overlay hidden until the mode becomes Bearbeiten. The change
	''' callback re-runs updateControl for the affected instance.
	''' </summary>
	Public Shared ReadOnly EditorModusProperty As DependencyProperty = _
		DependencyProperty.Register("EditorModus", GetType(EditorModus), GetType(KeinPlanOverlay), _
			New FrameworkPropertyMetadata(EditorModus.Ansicht, AddressOf EditorModusChanged))

	Public Property EditorModus() As EditorModus
		Get
			Return Me.GetValue(EditorModusProperty)
		End Get
		Set(ByVal value As EditorModus)
			Me.SetValue(EditorModusProperty, value)
		End Set
	End Property


	''' <summary>
	''' Subscribes to the singleton manager so that any property change, whatever its name,
	''' re-checks whether plans exist.
	''' </summary>
	Public Sub New()

		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()

		' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
		AddHandler VerteilerplanManager.Instance.PropertyChanged, AddressOf VerteilerplanManagerChanged
	End Sub


	Private Sub updateControl()
		Dim manager As VerteilerplanManager = VerteilerplanManager.Instance
		' All three conditions must hold. For example, in Bearbeiten with an initialized manager
		' and PlaeneCount 0 the overlay is visible, but one plan or an uninitialized manager
		' collapses it.
		If Me.EditorModus = EditorModus.Bearbeiten AndAlso manager.IsInited AndAlso manager.PlaeneCount = 0 Then
			Me.Visibility = Windows.Visibility.Visible
		Else
			Me.Visibility = Windows.Visibility.Collapsed
		End If
	End Sub

	Private Sub KeinPlanOverlay_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
		' In the designer, the command binding and the manager-based visibility are skipped.
		If DesignerProperties.GetIsInDesignMode(Me) Then
			Return
		End If
		ButtonNeu.Command = VerteilerplanManager.Instance.Befehle.cmdNewVerteilerplan
		' Initialize
		updateControl()
	End Sub

	Private Shared Sub EditorModusChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
		Dim c As KeinPlanOverlay = CType(sender, KeinPlanOverlay)
		c.updateControl()
	End Sub

	Private Sub VerteilerplanManagerChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
		updateControl()
	End Sub

	''' <summary>
	''' Switching to Ansicht fires EditorModusChanged, which collapses the overlay.
	''' </summary>
	Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
		EditorModus = InstromKernel.EditorModus.Ansicht
	End Sub
End Class
