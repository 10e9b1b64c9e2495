' Code-behind of a numeric up/down user control that shows its value scaled, with a prefix placed
' before a base unit. Value is a dependency property clamped to Minimum and Maximum in its CLR
' setter, which then raises ValueChanged so both text boxes are redrawn from ValueString. Pressing
' an arrow button steps once through AlterValue, captures the mouse and enables a DispatcherTimer.
' After an initial delay, that timer keeps stepping in the same direction until capture is lost.
' Typed text is read on Enter or on focus loss and multiplied by the coefficient that the last
' ValueString call left in _coefficient. The timer exists only after UserControl_Loaded, so the
' button handlers need that event to have run first.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Markup
Imports SyviNor
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Windows.Input

''' <summary>
''' A numeric updown control which takes htdie as unit indicator
''' </summary>
Public Class PhyNumUpDown

#Region "Konstanten"
    ''' <summary>
    ''' Time after a press before ticks start changing the value; the press itself has already
    ''' stepped once.
    ''' </summary>
    Private Const INITIAL_DELAY_MILLISECONDS As Integer = 500
    ''' <summary>
    ''' Tick period while a button is held; each press resets _timerIntervall to this value.
    ''' </summary>
    Private Const INITIAL_TIMER_INTERVALL_MILLISECONDS As Integer = 100
#End Region

#Region "Deklarationen"
    ''' <summary>
    ''' Handlers receive the value read back after SetValue, which is the old value if the change
    ''' callback rejected the new one.
    ''' </summary>
    Public Delegate Sub ValueChangedEventHandler(ByVal newValue As Double)
    Public Event ValueChanged As ValueChangedEventHandler

    ''' <summary>
    ''' Stays Nothing until UserControl_Loaded creates it.
    ''' </summary>
    Private _timer As DispatcherTimer = Nothing
    Private _timerIntervall As Integer = INITIAL_TIMER_INTERVALL_MILLISECONDS
    ''' <summary>
    ''' Set by a button press and cleared by the first tick that gets past the delay check, so later
    ''' ticks skip the time comparison.
    ''' </summary>
    Private _initialDelay As Boolean = False
    Private _buttonDownTime As Date = Now
    ''' <summary>
    ''' Direction the timer keeps stepping in, taken from the last pressed button.
    ''' </summary>
    Private _doIncrease As Boolean = True
    ''' <summary>
    ''' _prefix and _coefficient are passed to clsTools.SkalaEinheit by ValueString and then used as
    ''' the shown prefix and divisor. The text box shows Value / _coefficient, typed numbers are
    ''' multiplied back by _coefficient, and emptying the text resets them to "" and 1.
    ''' </summary>
    Private _prefix As String = ""
    Private _coefficient As Double = 1
    ''' <summary>
    ''' Set when Enter accepted a number, so the LostFocus that follows does not parse the text a
    ''' second time; that LostFocus clears it.
    ''' </summary>
    Private _keyPressed As Boolean = False
#End Region

#Region "Dependency property) (Value)"
    Public Shared ValueProperty As DependencyProperty = _
        DependencyProperty.Register("Value", _
                                    GetType(Double), _
                                    GetType(PhyNumUpDown), _
                                    New FrameworkPropertyMetadata(0.0, New PropertyChangedCallback(AddressOf OnValuePropertyChanged)))

    ''' <summary>
    ''' Wert des NumberUp-Down-Steuerelements.
    ''' </summary>
    Public Property Value() As Double
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(ByVal value As Double)
            ' A NaN bound means unbounded. Maximum is checked before Minimum, so Minimum wins if
            ' the two cross. Example: Minimum 0 and Maximum 10, assigning 12 stores 10.
            ' Comparisons with NaN are false, so a NaN value passes both checks and is left to
            ' OnValuePropertyChanged. Bindings and direct SetValue calls skip this clamping.
            If Not Double.IsNaN(Me.Maximum) Then
                If value > Me.Maximum Then
                    value = Me.Maximum
                End If
            End If
            If Not Double.IsNaN(Me.Minimum) Then
                If value < Me.Minimum Then
                    value = Me.Minimum
                End If
            End If

            SetValue(ValueProperty, value)
            ' Reads the property back instead of using value, so a revert done by
            ' OnValuePropertyChanged is what handlers see.
            RaiseEvent ValueChanged(GetValue(ValueProperty))
        End Set
    End Property

    Private ReadOnly Property ValueString() As String
        Get
            ' SkalaEinheit runs before the division so _coefficient belongs to the current Value;
            ' the unit box later shows the _prefix this call left.
            clsTools.SkalaEinheit(Value, _prefix, _coefficient, NotValidUnitPrefix, 1)
            Return (Value / _coefficient).ToString
        End Get
    End Property

    Private Sub OnValueChanged(ByVal newValue As Double) Handles Me.ValueChanged
        ' Nothing is written before the text boxes are loaded; their Loaded handlers fill them
        ' then.
        If Me.TextBoxNumeric IsNot Nothing Then
            If Me.TextBoxNumeric.IsLoaded Then
                Me.TextBoxNumeric.Text = ValueString
                Me.TextBoxUnit.Text = _prefix + Unit
            End If
        End If
    End Sub
#End Region

#Region "Dependency property (Minimum)"
    Public Shared MinimumProperty As DependencyProperty = _
        DependencyProperty.Register("Minimum", _
                                    GetType(Double), _
                                    GetType(PhyNumUpDown), _
                                    New FrameworkPropertyMetadata(Double.NaN, New PropertyChangedCallback(AddressOf OnMinimumPropertyChanged)))
    ''' <summary>
    ''' Minimum value for the NumberUpDown-control, default = Double.NaN.
    ''' </summary>
    Public Property Minimum() As Double
        Get
            Return GetValue(MinimumProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(MinimumProperty, value)
        End Set
    End Property
#End Region

#Region "Dependency property (Maximum)"
    Public Shared MaximumProperty As DependencyProperty = _
        DependencyProperty.Register("Maximum", _
                                    GetType(Double), _
                                    GetType(PhyNumUpDown), _
                                    New FrameworkPropertyMetadata(Double.NaN, New PropertyChangedCallback(AddressOf OnMaximumPropertyChanged)))
    ''' <summary>
    ''' Maximum value of the NumberUpDown-control, default = Double.NaN.
    ''' </summary>
    Public Property Maximum() As Double
        Get
            Return GetValue(MaximumProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(MaximumProperty, value)
        End Set
    End Property
#End Region

#Region "Dependency property (Unit)"
    Public Shared UnitProperty As DependencyProperty = _
        DependencyProperty.Register("Unit", _
                                    GetType(String), _
                                    GetType(PhyNumUpDown), _
                                    New FrameworkPropertyMetadata("", New PropertyChangedCallback(AddressOf OnUnitChanged)))
    ''' <summary>
    ''' basis unit, default = "".
    ''' </summary>
    Public Property Unit() As String
        Get
            Return GetValue(UnitProperty)
        End Get
        Set(ByVal value As String)
            SetValue(UnitProperty, value)
        End Set
    End Property
#End Region

#Region "Dependency property (NotValidUnitPrefix)"
    Public Shared NotValidUnitPrefixProperty As DependencyProperty = _
        DependencyProperty.Register("NotValidUnitPrefix", _
                                    GetType(String), _
                                    GetType(PhyNumUpDown), _
                                    New FrameworkPropertyMetadata("G", New PropertyChangedCallback(AddressOf OnPrefixChanged)))
    ''' <summary>
    ''' Prefix for a value which must not be reduced anymore, default = "G".
    ''' </summary>
    Public Property NotValidUnitPrefix() As String
        Get
            Return GetValue(NotValidUnitPrefixProperty)
        End Get
        Set(ByVal value As String)
            SetValue(NotValidUnitPrefixProperty, value)
        End Set
    End Property
#End Region

#Region "Dependency property (Significance)"
    ''' <summary>
    ''' Number of significant digits that AlterValue keeps when it steps.
    ''' </summary>
    Public Shared SignificanceProperty As DependencyProperty = _
        DependencyProperty.Register("Significance", _
                                    GetType(System.UInt16), _
                                    GetType(PhyNumUpDown), _
                                    New FrameworkPropertyMetadata(CType(2, UInt16), New PropertyChangedCallback(AddressOf OnSignificancePropertyChanged)))
    ''' <summary>
    ''' Significance of the resulting value, default = 2.
    ''' </summary>
    Public Property Significance() As UInt16
        Get
            Return GetValue(SignificanceProperty)
        End Get
        Set(ByVal value As UInt16)
            SetValue(SignificanceProperty, value)
        End Set
    End Property
#End Region

#Region "Dependency property (MinimumIncrement)"
    ''' <summary>
    ''' Lower bound for the step AlterValue computes; NaN leaves the computed step as it is.
    ''' </summary>
    Public Shared MinimumIncrementProperty As DependencyProperty = _
        DependencyProperty.Register("MinimumIncrement", _
                                    GetType(Double), _
                                    GetType(PhyNumUpDown), _
                                    New FrameworkPropertyMetadata(Double.NaN, New PropertyChangedCallback(AddressOf OnMinimalIncrementPropertyChanged)))
    ''' <summary>
    ''' Minimum increment or decrement of the value, default = Double.NaN (Automatic calculation to keep the original significance of the value).
    ''' </summary>
    Public Property MinimumIncrement() As Double
        Get
            Return GetValue(MinimumIncrementProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(MinimumIncrementProperty, value)
        End Set
    End Property
#End Region

#Region "DependencyProperty OnChanged functions"
    Public Shared Sub OnValuePropertyChanged(ByVal dp As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        ' NaN and infinity are rejected by writing the old value back. That nested change is
        ' finite, so it does not recurse again. Through the Value setter, +Infinity only gets here
        ' when Maximum is NaN, since a set Maximum clamps it first.
        If Double.IsNaN(e.NewValue) Or Double.IsInfinity(e.NewValue) Then
            dp.SetValue(ValueProperty, CDbl(e.OldValue))
        End If
    End Sub

    ''' <summary>
    ''' These callbacks have empty bodies, so changing Minimum, Maximum, Unit, NotValidUnitPrefix,
    ''' Significance or MinimumIncrement neither re-clamps Value nor redraws the text boxes. New
    ''' settings apply at the next set or step.
    ''' </summary>
    Public Shared Sub OnMinimumPropertyChanged(ByVal dp As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
    End Sub

    Public Shared Sub OnMaximumPropertyChanged(ByVal dp As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
    End Sub

    Public Shared Sub OnUnitChanged(ByVal dp As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
    End Sub

    Public Shared Sub OnPrefixChanged(ByVal dp As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
    End Sub

    Public Shared Sub OnSignificancePropertyChanged(ByVal dp As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
    End Sub

    Public Shared Sub OnMinimalIncrementPropertyChanged(ByVal dp As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
    End Sub

#End Region

#Region "Function to change the value"
    Private Sub IncreaseValue()
        AlterValue(True)
    End Sub

    Private Sub DecreaseValue()
        AlterValue(False)
    End Sub

    ''' <summary>
    ''' Changes Value by one unit in its Significance-th significant digit, working on the magnitude
    ''' and putting the sign back afterwards, then redraws both text boxes. The Value setter applies
    ''' Minimum and Maximum to the result.
    ''' </summary>
    Private Sub AlterValue(ByVal increase As Boolean)
        Dim IncreaseInt As Integer
        Dim Result As Double
        Dim Sign As Integer = 1

        If increase Then IncreaseInt = 1 Else IncreaseInt = -1

        Result = Value

        ' Negative values are stepped on their magnitude. With Significance 2, increasing -250
        ' gives -260 and decreasing gives -240.
        If Result < 0 Then
            Sign = -1
            Result = -Result
        End If

        ' When the magnitude differs from what ZahlSignifikant returns for it, that result
        ' replaces it. An increase then stops with only this adjustment, while a decrease goes on
        ' to step from the adjusted magnitude.
        If Result <> clsTools.ZahlSignifikant(Result, Significance) Then
            Result = clsTools.ZahlSignifikant(Result, Significance)
            If IncreaseInt > 0 Then
                Value = (Sign * Result)
                TextBoxNumeric.Text = ValueString
                TextBoxUnit.Text = _prefix + Unit
                Exit Sub
            End If
        End If

        Dim Exp As Double
        Dim Inkrement As Double

        ' Int rounds toward negative infinity. Example with Significance 2 and Result 250: Log10
        ' is 2.39, so Exp is 3 and Inkrement is 10^1 = 10. With Result 0.05: Log10 is -1.30, so
        ' Exp is -1 and Inkrement is 0.001.
        Exp = Int(Math.Log10(Result)) + 1
        Inkrement = Math.Pow(10, Exp - Significance)

        ' At an exact power of ten, a decrease uses a step ten times smaller. With Significance 2,
        ' 100 goes down to 99 rather than 90, but up to 110.
        If Math.Pow(10, Exp - 1) = Result Then
            If Not increase Then
                Inkrement = Inkrement / 10
            End If
        End If

        ' Example: MinimumIncrement 0.5 turns a computed step of 0.01 into 0.5.
        If Not Double.IsNaN(MinimumIncrement) Then
            If Inkrement < MinimumIncrement Then
                Inkrement = MinimumIncrement
            End If
        End If

        ' For a zero magnitude, Log10 gives negative infinity and Inkrement becomes 0. A positive
        ' MinimumIncrement has already replaced it by this point, so the result is plus or minus
        ' that value. With MinimumIncrement NaN, either button sets Value to 1, because Sign is 1
        ' for zero.
        If Result = 0 And Inkrement = 0 Then
            If (Double.IsNaN(MinimumIncrement)) Then
                Value = (Sign * 1)
            Else
                Value = (Sign * MinimumIncrement)
            End If
        Else
            Value = (Sign * (Result + IncreaseInt * Inkrement))
        End If

        TextBoxNumeric.Text = ValueString
        TextBoxUnit.Text = _prefix + Unit
    End Sub
#End Region

#Region "Timer for increasing the value"
    ''' <summary>
    ''' Called every _timerIntervall while a button holds the capture. Ticks inside the initial
    ''' delay do nothing; later ticks step in the direction stored in _doIncrease.
    ''' </summary>
    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        'If delaytime is not over then return
        If _initialDelay = True And Now.Subtract(_buttonDownTime).Milliseconds < INITIAL_DELAY_MILLISECONDS Then
            Exit Sub
        Else
            _initialDelay = False
            AlterValue(_doIncrease)
        End If
    End Sub
#End Region

#Region "Loading of the user control"
    Private Sub UserControl_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The timer is created disabled and only the button handlers start and stop it.
        ' The text box's DataContext = Me makes bindings inside it resolve against the control's
        ' own properties, while the control keeps the data context it inherits.
        _timer = New DispatcherTimer
        AddHandler _timer.Tick, New EventHandler(AddressOf Tick)
        _timer.Interval = TimeSpan.FromMilliseconds(_timerIntervall)
        _timer.IsEnabled = False
        TextBoxNumeric.DataContext = Me
    End Sub

    Private Sub TextBoxNumeric_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        TextBoxNumeric.Text = ValueString
    End Sub

    ''' <summary>
    ''' Shows whatever prefix the last ValueString call stored, combined with Unit.
    ''' </summary>
    Private Sub TextBoxUnit_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        TextBoxUnit.Text = _prefix + Unit
    End Sub
#End Region

#Region "Increase button"
    Private Sub ButtonUp_PreviewMouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Capturing the mouse routes the button release to this button even outside its bounds.
        ' The timer is stopped only in the LostMouseCapture handler.
        ButtonUp.CaptureMouse()

        _doIncrease = True
        _buttonDownTime = DateTime.Now
        _initialDelay = True

        ' A fresh press always starts from the initial tick period.
        _timerIntervall = INITIAL_TIMER_INTERVALL_MILLISECONDS
        _timer.Interval = TimeSpan.FromMilliseconds(_timerIntervall)
        _timer.IsEnabled = True

        ' Steps once at once, so a short click changes the value exactly once before the timer's
        ' delay has passed.
        IncreaseValue()
    End Sub

    Private Sub ButtonUp_PreviewMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Releasing the capture raises LostMouseCapture, which stops the timer.
        ButtonUp.ReleaseMouseCapture()
    End Sub

    Private Sub ButtonUp_LostMouseCapture(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ' Runs on any loss of capture, not only on button release, so repeating stops in either
        ' case.
        _timer.IsEnabled = False
    End Sub
#End Region

#Region "Decrease button"
    ''' <summary>
    ''' Same sequence as the increase button, with _doIncrease False and a single step down.
    ''' </summary>
    Private Sub ButtonDown_PreviewMouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ButtonDown.CaptureMouse()

        _doIncrease = False
        _buttonDownTime = DateTime.Now
        _initialDelay = True

        _timerIntervall = INITIAL_TIMER_INTERVALL_MILLISECONDS
        _timer.Interval = TimeSpan.FromMilliseconds(_timerIntervall)
        _timer.IsEnabled = True

        DecreaseValue()
    End Sub

    Private Sub ButtonDown_PreviewMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ButtonDown.ReleaseMouseCapture()
    End Sub

    Private Sub ButtonDown_LostMouseCapture(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        _timer.IsEnabled = False
    End Sub
#End Region

#Region "TextBox for the value"
    Private Sub TextBoxNumeric_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        Select Case e.Key
            Case Key.Enter
                Dim x As Double
                ' TryParse without a culture uses the current culture. The number is read in the
                ' shown prefix scale, so a typed 2.5 with _coefficient 1000 stores 2500.
                If Double.TryParse(TextBoxNumeric.Text, x) Then
                    ' Set before MoveFocus, because moving focus raises LostFocus and that handler
                    ' checks this flag.
                    _keyPressed = True
                    Value = x * _coefficient
                    TextBoxNumeric.Text = ValueString
                    TextBoxNumeric.MoveFocus(New TraversalRequest(FocusNavigationDirection.Previous))
                Else
                    ' Unparsable text stays in the box and Value is unchanged.
                    Beep()
                End If

                TextBoxUnit.Text = _prefix + Unit
        End Select
    End Sub

    Private Sub TextBoxNumeric_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        ' An empty box drops the scaling, so the unit box shows the bare Unit.
        If TextBoxNumeric.Text.Length = 0 Then
            _coefficient = 1
            _prefix = ""
        End If
        TextBoxUnit.Text = _prefix + Unit
    End Sub

    Private Sub TextBoxNumeric_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Not _keyPressed Then
            Try
                ' Double.Parse throws on empty or unparsable text; the catch then writes the
                ' current value back in place of the typed text.
                Dim x As Double = Double.Parse(TextBoxNumeric.Text)
                Value = x * _coefficient
            Catch ex As System.Exception
                TextBoxNumeric.Text = ValueString
            End Try
            TextBoxUnit.Text = _prefix + Unit
        Else
            ' Consumes the flag set on Enter, so the next focus loss parses again.
            _keyPressed = False
        End If
    End Sub
#End Region

End Class
