' Implements a numeric spin control that keeps a clamped Double value, shows it in TextBoxNumeric
' and steps it with buttons, mouse wheel or typed input. Value, Minimum, Maximum and Unit are
' dependency properties shared with PhyNumUpDown through AddOwner, while DecimalDigits and Step
' are registered here. Button presses capture the mouse, apply one step at once and start a
' DispatcherTimer whose Tick repeats the step until capture is lost. Every value change goes
' through the Value setter, whose ValueChanged event rewrites the text box. The timer is created
' in UserControl_Loaded, so the button handlers need Loaded to have run first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Partial Public Class NumUpDown
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Ticks during the first half second of a press are skipped, so a short click changes the
    ''' value only once.
    ''' </summary>
    Protected Const INITIAL_DELAY_MILLISECONDS As Integer = 500
    Protected Const INITIAL_TIMER_INTERVALL_MILLISECONDS As Integer = 100

    Public Shared ValueProperty As DependencyProperty = PhyNumUpDown.ValueProperty.AddOwner(GetType(NumUpDown))
    Public Shared MinimumProperty As DependencyProperty = PhyNumUpDown.MinimumProperty.AddOwner(GetType(NumUpDown))
    Public Shared MaximumProperty As DependencyProperty = PhyNumUpDown.MaximumProperty.AddOwner(GetType(NumUpDown))
    Public Shared UnitProperty As DependencyProperty = PhyNumUpDown.UnitProperty.AddOwner(GetType(NumUpDown))
    Public Shared DecimalDigitsProperty As DependencyProperty = DependencyProperty.Register("DecimalDigits", GetType(System.UInt16), GetType(NumUpDown), New FrameworkPropertyMetadata(CType(0, System.UInt16), AddressOf OnDecimalDigitsPropertyChanged))
    ''' <summary>
    ''' NaN is the default and means "no fixed step": AlterValue then steps by one unit of the last
    ''' shown decimal digit.
    ''' </summary>
    Public Shared StepProperty As DependencyProperty = DependencyProperty.Register("Step", GetType(Double), GetType(NumUpDown), New FrameworkPropertyMetadata(System.Double.NaN, AddressOf OnStepPropertyChanged))

    Public Event ValueChanged(newValue As Double)

    ''' <summary>
    ''' Created in UserControl_Loaded and only enabled between a button press and the loss of mouse
    ''' capture.
    ''' </summary>
    Protected _timer As System.Windows.Threading.DispatcherTimer = Nothing
    Protected _timerIntervall As Integer = INITIAL_TIMER_INTERVALL_MILLISECONDS
    ''' <summary>
    ''' Values 0 or 2; reaching 2 blocks any further tenfold speed-up during the same press.
    ''' </summary>
    Protected _speedStep As Integer = 0
    Protected _initialDelay As Boolean = False
    Protected _buttonDownTime As Date = Now
    Protected _doIncrease As Boolean = True
    ''' <summary>
    ''' Step used when Step is NaN or infinite, e.g. DecimalDigits 2 gives 0.01; Tick may multiply
    ''' it by 10 during a long press.
    ''' </summary>
    Protected _inkrementStep As Double = 1.0

    Public Shadows Property Value As Double
        Get
            Return CType(MyBase.GetValue(ValueProperty), Double)
        End Get
        Set(value As Double)
            ' NaN and infinite input is dropped silently, leaving the old value and raising no
            ' event.
            If Double.IsNaN(value) OrElse Double.IsInfinity(value) Then
                Exit Property
            End If

            ' A NaN bound means unbounded; e.g. Maximum 10 and input 12 stores 10. The event below
            ' fires even when the stored value did not change.
            If Not Double.IsNaN(Maximum) Then value = If(value <= Maximum, value, Maximum)
            If Not Double.IsNaN(Minimum) Then value = If(value >= Minimum, value, Minimum)
            MyBase.SetValue(ValueProperty, value)

            RaiseEvent ValueChanged(CType(MyBase.GetValue(ValueProperty), Double))
        End Set
    End Property

    Protected ReadOnly Property ValueString As String
        Get
            Dim tmpVal As Double = Value
            ' Fixed-point format with DecimalDigits places, e.g. "F2" renders 3.14159 as "3.14".
            Return tmpVal.ToString("F" + DecimalDigits.ToString)
        End Get
    End Property

    Public Property Minimum As Double
        Get
            Return CType(MyBase.GetValue(MinimumProperty), Double)
        End Get
        Set(value As Double)
            MyBase.SetValue(MinimumProperty, value)
        End Set
    End Property

    Public Property Maximum As Double
        Get
            Return CType(MyBase.GetValue(MaximumProperty), Double)
        End Get
        Set(value As Double)
            MyBase.SetValue(MaximumProperty, value)
        End Set
    End Property

    Public Shadows Property DecimalDigits As System.UInt16
        Get
            Return CType(MyBase.GetValue(DecimalDigitsProperty), UInt16)
        End Get
        Set(value As System.UInt16)
            MyBase.SetValue(DecimalDigitsProperty, value)
            ' Keeps the fallback step at one unit of the last displayed digit.
            _inkrementStep = 1.0 / Math.Pow(10.0, DecimalDigits)
        End Set
    End Property

    Public Shadows Property Unit As String
        Get
            Return CType(MyBase.GetValue(UnitProperty), String)
        End Get
        Set(value As String)
            MyBase.SetValue(UnitProperty, value)
            ' The unit box may not exist yet when the property is set during initialization.
            If TextBoxUnit IsNot Nothing Then
                TextBoxUnit.Text = CType(MyBase.GetValue(UnitProperty), String)
            End If
        End Set
    End Property
    Public Shadows Property [Step] As Double
        Get
            Return CType(MyBase.GetValue(StepProperty), Double)
        End Get

        Set(value As Double)
            MyBase.SetValue(StepProperty, value)
        End Set
    End Property

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
    End Sub

    Public Shared Sub OnDecimalDigitsPropertyChanged(dp As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' Not need to implement this function
    End Sub

    Public Shared Sub OnStepPropertyChanged(dp As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' Not need to implement this function
    End Sub

    Protected Sub IncreaseValue()
        AlterValue(True)
    End Sub

    Protected Sub DecreaseValue()
        AlterValue(False)
    End Sub

    Protected Sub AlterValue(increase As Boolean)
        Dim factor As Double = If(increase, 1.0, -1.0)

        'Creating new value depending on "Step"-Property
        Dim newValue As Double = Me.Value
        ' Without a usable Step the value moves by _inkrementStep without snapping.
        If Double.IsNaN([Step]) Or Double.IsInfinity([Step]) Then
            newValue += factor * _inkrementStep
        Else
            If increase Then
                ' Snaps up to the Step grid, then adds one step: value 7.3, Step 0.5 gives
                ' Ceiling(14.6)=15, 7.5 + 0.5 = 8.0.
                newValue = Math.Ceiling(newValue / [Step]) * [Step] + factor * [Step]
            Else
                ' Snaps down, then subtracts: 7.3 with Step 0.5 gives Floor(14.6)=14, 7.0 - 0.5 =
                ' 6.5.
                newValue = Math.Floor(newValue / [Step]) * [Step] + factor * [Step]
            End If
        End If
        If Not Double.IsNaN(Me.Maximum) Then newValue = If(newValue <= Me.Maximum, newValue, Me.Maximum)
        If Not Double.IsNaN(Me.Minimum) Then newValue = If(newValue >= Me.Minimum, newValue, Me.Minimum)
        Me.Value = newValue

        ' Refreshes the text explicitly, as the Value setter's event handler only writes when the
        ' text box is loaded.
        TextBoxNumeric.Text = Me.ValueString
    End Sub

    Protected Sub Tick(sender As Object, e As EventArgs)
        Dim timeSpan As TimeSpan = Now.Subtract(_buttonDownTime)
        ' Uses the Milliseconds component of the elapsed time while the initial delay is active.
        If _initialDelay And timeSpan.Milliseconds < INITIAL_DELAY_MILLISECONDS Then
            ' do nothing
        Else
            _initialDelay = False
            AlterValue(_doIncrease)

            ' Speeds up once per press: when the value lands on a multiple of ten steps and the
            ' seconds component exceeds 1, e.g. step 1 reaching 20, later ticks step by 10.
            If Math.IEEERemainder(Me.Value, _inkrementStep * 10) = 0 _
                    And timeSpan.Seconds > 1 _
                    And _speedStep < 2 Then

                _speedStep = 2
                _inkrementStep *= 10
            End If
        End If
    End Sub


    Protected Sub UserControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        ' A new timer per Loaded event; the press handlers use this instance and the
        ' LostMouseCapture handlers stop it.
        _timer = New System.Windows.Threading.DispatcherTimer()
        AddHandler _timer.Tick, AddressOf Tick
        _speedStep = 0
        _timer.Interval = TimeSpan.FromMilliseconds(_timerIntervall)
        _timer.IsEnabled = False

        ' the following code snipped will set the DataContext of
        ' the TextBox to the correct DataContext in case it is
        ' created dynamically by user code, while the control keeps the data context it inherits
        TextBoxNumeric.DataContext = Me
    End Sub

    ''' <summary>
    ''' Shows the formatted current value as soon as the text box exists.
    ''' </summary>
    Protected Sub TextBoxNumeric_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        TextBoxNumeric.Text = Me.ValueString
    End Sub

    Protected Sub ButtonUp_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Capturing the mouse makes LostMouseCapture the single place where auto-repeat stops,
        ' even if the button is released outside the control.
        ButtonUp.CaptureMouse()
        _doIncrease = True
        _buttonDownTime = Date.Now
        _initialDelay = True
        _timerIntervall = INITIAL_TIMER_INTERVALL_MILLISECONDS
        _timer.Interval = TimeSpan.FromMilliseconds(_timerIntervall)
        ' Resets any speed-up left over from the previous press.
        _inkrementStep = 1.0 / Math.Pow(10.0, DecimalDigits)
        _speedStep = 0
        _timer.IsEnabled = True
        ' One immediate step, so a single click changes the value without waiting for the timer.
        IncreaseValue()
    End Sub

    Protected Sub ButtonUp_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Releasing capture raises LostMouseCapture, which disables the timer.
        ButtonUp.ReleaseMouseCapture()
    End Sub

    Protected Sub ButtonUp_LostMouseCapture(sender As Object, e As System.Windows.Input.MouseEventArgs)
        _timer.IsEnabled = False
    End Sub

    Protected Sub ButtonDown_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ButtonDown.CaptureMouse()
        ' Mirrors the up button, but the timer repeats decreases.
        _doIncrease = False
        _buttonDownTime = Date.Now
        _initialDelay = True
        _timerIntervall = INITIAL_TIMER_INTERVALL_MILLISECONDS
        _timer.Interval = TimeSpan.FromMilliseconds(_timerIntervall)
        _inkrementStep = 1.0 / Math.Pow(10.0, DecimalDigits)
        _speedStep = 0
        _timer.IsEnabled = True
        DecreaseValue()
    End Sub

    Protected Sub ButtonDown_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ButtonDown.ReleaseMouseCapture()
    End Sub

    Protected Sub ButtonDown_LostMouseCapture(sender As Object, e As System.Windows.Input.MouseEventArgs)
        _timer.IsEnabled = False
    End Sub

    Protected Sub TextBoxNumeric_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        Dim newVal As Double
        Select Case e.Key
            ' Only Enter is handled; other keys edit the text box normally.
            Case Key.Enter
                'the user pressed enter, ok so tidy him up
                If Double.TryParse(TextBoxNumeric.Text, newVal) Then
                    Me.Value = newVal
                    TextBoxNumeric.Text = Me.ValueString

                    ' Moving focus away triggers TextBoxNumeric_LostFocus, which parses the
                    ' already normalized text again.
                    TextBoxNumeric.MoveFocus(New TraversalRequest(FocusNavigationDirection.Previous))
                Else
                    Beep()
                End If

        End Select
    End Sub

    Protected Sub TextBoxNumeric_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim newVal As Double
        Try
            ' Parsing uses the current culture; empty or invalid text throws and is caught below.
            ' A valid value is clamped by the Value setter, whose event reformats the text.
            newVal = Double.Parse(TextBoxNumeric.Text)
            Me.Value = newVal
        Catch ex As Exception
            ' silently keep the old value
            TextBoxNumeric.Text = Me.ValueString
        End Try
    End Sub

    Protected Sub OnValueChanged(newValue As Double) Handles Me.ValueChanged
        ' ValueChanged can fire before the template is loaded, e.g. when Value is set during
        ' initialization.
        If Not TextBoxNumeric Is Nothing AndAlso TextBoxNumeric.IsLoaded Then
            TextBoxNumeric.Text = Me.ValueString
        End If
    End Sub

    Protected Sub TextBoxUnit_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Collapses the unit box when there is no unit text, so it takes no layout space.
        If TextBoxUnit.Text.Length > 0 Then
            TextBoxUnit.Visibility = Windows.Visibility.Visible
        Else
            TextBoxUnit.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Protected Sub TextBoxUnit_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Copies the current Unit into the box and sets its visibility when it first loads.
        If Unit.Length > 0 Then
            TextBoxUnit.Text = Unit
            TextBoxUnit.Visibility = Windows.Visibility.Visible
        Else
            TextBoxUnit.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub UserControl_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs)
        ' One step per wheel event whatever the size of Delta; scrolling away from the user
        ' (positive Delta) increases.
        AlterValue(e.Delta > 0)
    End Sub
End Class
