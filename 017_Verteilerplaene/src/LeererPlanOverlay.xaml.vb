' Shows a hint overlay while editing when the selected plan has no elements. The hint is
' suppressed if the user has dismissed it for that plan, or if the program setting
' VerteilerLeerInfoVerstecken is on. _WasClosed remembers a dismissal and is cleared whenever
' EditorModus changes or a different plan gets selected. _LastPlan serves to tell a new selection
' from a repeated notification. The close button stores the checkbox as the program setting, calls
' Anwendung.WriteSettings and then hides the overlay.
Imports System.ComponentModel
Imports System.Windows
Imports InstromKernel
Imports System.Windows.Controls

Partial Public Class LeererPlanOverlay
	Inherits UserControl


	Public Shared ReadOnly EditorModusProperty As DependencyProperty = _
		DependencyProperty.Register("EditorModus", GetType(EditorModus), GetType(LeererPlanOverlay), _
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
	''' Set by the close button. While true, it keeps the hint hidden for the current plan and
	''' editing session.
	''' </summary>
	Private _WasClosed As Boolean = False
	Public ReadOnly Property WasClosed() As Boolean
		Get
			Return _WasClosed
		End Get
	End Property

	''' <summary>
	''' Holds the plan selected at the last SelectedPlan notification, so the handler can tell
	''' whether the selection really changed.
	''' </summary>
	Private _LastPlan As Verteilerplan = Nothing

	Public Sub New()

		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()

		' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
		AddHandler VerteilerplanManager.Instance.PropertyChanged, AddressOf VerteilerplanManagerChanged
	End Sub

	Private Sub updateControl()
		Dim manager As VerteilerplanManager = VerteilerplanManager.Instance
		' Visibility is re-evaluated only on load, on mode changes, on SelectedPlan notifications
		' and on close. Elements added to a plan therefore do not hide the hint by themselves.
		If Me.EditorModus = EditorModus.Bearbeiten AndAlso manager.IsInited _
		AndAlso manager.SelectedPlan IsNot Nothing AndAlso manager.SelectedPlan.Elemente.Count = 0 _
		AndAlso Not _WasClosed AndAlso Not Anwendung.Programm.VerteilerLeerInfoVerstecken Then
			Me.Visibility = Windows.Visibility.Visible
		Else
			Me.Visibility = Windows.Visibility.Collapsed
		End If
	End Sub

	Private Sub LeererPlanOverlay_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
		If DesignerProperties.GetIsInDesignMode(Me) Then
			Return
		End If
		' Initialize
		updateControl()
	End Sub


	Private Shared Sub EditorModusChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
		Dim c As LeererPlanOverlay = CType(sender, LeererPlanOverlay)
		' Any mode change clears the dismissal, so entering Bearbeiten again shows the hint again
		' for an empty plan.
		c._WasClosed = False
		c.updateControl()
	End Sub

	Private Sub VerteilerplanManagerChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
		' Manager notifications for other property names are ignored.
		If e.PropertyName = "SelectedPlan" Then
			' The plans are compared by reference. A repeated notification for the same plan keeps
			' the dismissal, while a different plan clears it.
			If _LastPlan IsNot VerteilerplanManager.Instance.SelectedPlan Then
				_WasClosed = False
			End If
			updateControl()
			' The plan is stored after updateControl, so the next notification compares against
			' this selection.
			_LastPlan = VerteilerplanManager.Instance.SelectedPlan
		End If
	End Sub
	Private Sub ButtonClose_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonClose.Click
		' If the checkbox is ticked, the setting hides the hint in every later evaluation,
		' independent of _WasClosed.
		Anwendung.Programm.VerteilerLeerInfoVerstecken = Me.CheckNichtMehrAnzeigen.IsChecked
		Anwendung.WriteSettings()
		_WasClosed = True
		updateControl()
	End Sub

End Class
