Imports WPFControls.Messwert

''' <summary>
''' Holds no state of its own. Every IValue and mouse-frame member forwards to the inner Messwert or
''' myMouseFrame, so reads return whatever those hold.
''' </summary>
Public Class GebundenerMesswert
    Implements IValue, WPFControls.IMouseFrame

#Region " Eigenschaften "

    ''' <summary>
    ''' The selection colours are stored only on myMouseFrame, so setting one here changes the inner
    ''' frame directly. A later read returns whatever the frame holds at that moment, including
    ''' changes made to it elsewhere.
    ''' </summary>
    Public Property SelectedBackground As System.Windows.Media.Color Implements WPFControls.IMouseFrame.SelectedBackground
        Get
            Return myMouseFrame.SelectedBackground
        End Get
        Set(value As System.Windows.Media.Color)
            myMouseFrame.SelectedBackground = value
        End Set
    End Property
    Public Property SelectedBorderColor As System.Windows.Media.Color Implements WPFControls.IMouseFrame.SelectedBorderColor
        Get
            Return myMouseFrame.SelectedBorderColor
        End Get
        Set(value As System.Windows.Media.Color)
            myMouseFrame.SelectedBorderColor = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reports the inner frame's partner, while the setter couples two frames: after
    ''' assigning frame B here, B.LinkedMouseFrame is this control's MouseFrame and this control's
    ''' frame points at B.
    ''' </summary>
    Public Property LinkedMouseFrame As WPFControls.MouseFrame Implements WPFControls.IMouseFrame.LinkedMouseFrame
        Get
            Return myMouseFrame.LinkedMouseFrame
        End Get
        Set(value As WPFControls.MouseFrame)
            myMouseFrame.LinkedMouseFrame = value
            If value IsNot Nothing Then
                ' The partner frame is pointed at this control's frame, making the link mutual.
                ' Passing Nothing clears only this side.
                value.LinkedMouseFrame = MouseFrame
                ' This assignment repeats the one made before the partner's setter ran, so this
                ' frame ends up pointing at value even if that setter changed this frame's link.
                myMouseFrame.LinkedMouseFrame = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text and number both go straight to the inner Messwert; this wrapper does no parsing or
    ''' range check.
    ''' </summary>
    Public Property ValueString As String Implements IValue.ValueString
        Get
            Return Messwert.ValueString
        End Get
        Set(ByVal value As String)
            Messwert.ValueString = value
        End Set
    End Property

    ''' <summary>
    ''' Value and ValueString both write to the same inner Messwert, so Messwert, not this wrapper,
    ''' decides how setting one changes the other.
    ''' </summary>
    Public Property Value As Double Implements IValue.Value
        Get
            Return Messwert.Value
        End Get
        Set(ByVal value As Double)
            Messwert.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Limits are passed on as given; nothing here keeps MinValue below MaxValue.
    ''' </summary>
    Public Property MinValue As Double Implements IValue.MinValue
        Get
            Return Messwert.MinValue
        End Get
        Set(value As Double)
            Messwert.MinValue = value
        End Set
    End Property

    Public Property MaxValue As Double Implements IValue.MaxValue
        Get
            Return Messwert.MaxValue
        End Get
        Set(value As Double)
            Messwert.MaxValue = value
        End Set
    End Property

    ''' <summary>
    ''' The format string is stored on the inner Messwert unchanged, and an empty or Nothing value
    ''' is not replaced with a default here.
    ''' </summary>
    Public Property NullFormat As String Implements IValue.NullFormat
        Get
            Return Messwert.NullFormat
        End Get
        Set(value As String)
            Messwert.NullFormat = value
        End Set
    End Property

    Public Property MasterUnit As String Implements IValue.MasterUnit
        Get
            Return Messwert.MasterUnit
        End Get
        Set(value As String)
            Messwert.MasterUnit = value
        End Set
    End Property

    ''' <summary>
    ''' OperatorChar, K1 and K2 are plain strings passed through with no checks on length or
    ''' content.
    ''' </summary>
    Public Property OperatorChar As String Implements IValue.OperatorChar
        Get
            Return Messwert.OperatorChar
        End Get
        Set(value As String)
            Messwert.OperatorChar = value
        End Set
    End Property

    Public Property K1 As String Implements IValue.K1
        Get
            Return Messwert.K1
        End Get
        Set(value As String)
            Messwert.K1 = value
        End Set
    End Property

    Public Property K2 As String Implements IValue.K2
        Get
            Return Messwert.K2
        End Get
        Set(value As String)
            Messwert.K2 = value
        End Set
    End Property

    ''' <summary>
    ''' Font sizes go straight to the inner Messwert, and zero or negative sizes are not rejected
    ''' here.
    ''' </summary>
    Public Property FontSize1 As Double Implements IValue.FontSize1
        Get
            Return Messwert.FontSize1
        End Get
        Set(value As Double)
            Messwert.FontSize1 = value
        End Set
    End Property

    Public Property FontSize2 As Double Implements IValue.FontSize2
        Get
            Return Messwert.FontSize2
        End Get
        Set(value As Double)
            Messwert.FontSize2 = value
        End Set
    End Property

    ''' <summary>
    ''' Thickness is a structure, so the getter hands back a copy. Changing fields on that result
    ''' does not alter the inner margin; only assigning a whole new Thickness through the setter
    ''' does.
    ''' </summary>
    Public Property MarginLow As System.Windows.Thickness Implements IValue.MarginLow
        Get
            Return Messwert.MarginLow
        End Get
        Set(value As System.Windows.Thickness)
            Messwert.MarginLow = value
        End Set
    End Property

    ''' <summary>
    ''' The digit count is forwarded as given, so zero or negative counts reach Messwert unchecked.
    ''' </summary>
    Public Property SignificantDigits As Integer Implements IValue.SignificantDigits
        Get
            Return Messwert.SignificantDigits
        End Get
        Set(value As Integer)
            Messwert.SignificantDigits = value
        End Set
    End Property

    ''' <summary>
    ''' Both minimum widths are forwarded separately, and nothing keeps them consistent with each
    ''' other or with the control's own width.
    ''' </summary>
    Public Property MinWidthLeftSide As Double Implements IValue.MinWidthLeftSide
        Get
            Return Messwert.MinWidthLeftSide
        End Get
        Set(value As Double)
            Messwert.MinWidthLeftSide = value
        End Set
    End Property

    Public Property MinWidthRightSide As Double Implements IValue.MinWidthRightSide
        Get
            Return Messwert.MinWidthRightSide
        End Get
        Set(value As Double)
            Messwert.MinWidthRightSide = value
        End Set
    End Property

    ''' <summary>
    ''' Other controls link to this inner frame, not to the user control itself.
    ''' </summary>
    Public ReadOnly Property MouseFrame As WPFControls.MouseFrame Implements WPFControls.IMouseFrame.MouseFrame
        Get
            ' Returns the field itself rather than a copy, so the LinkedMouseFrame setter above
            ' gives partner frames this exact instance.
            Return myMouseFrame
        End Get
    End Property

#End Region

    ''' <summary>
    ''' InitializeComponent must run before any property is used, because every getter and setter
    ''' reads myMouseFrame or Messwert, which are set up during component initialisation.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()
    End Sub
End Class
