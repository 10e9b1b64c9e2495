' Provides a composite control that passes every IValue member straight through to the inner
' Messwert element, and passes selection colours and frame links through to the inner myMouseFrame
' element. Setting any of the three LinkedMouseFrame properties links both frames to each other on
' the same slot, so the partner frame refers back to this control's frame. GetParentControl lets a
' nested element find the nearest enclosing GebundenerMesswert by walking up the Parent chain. The
' class keeps no values of its own, so reading a property back returns whatever the inner element
' stores.
Imports System.Windows

Public Class GebundenerMesswert 
    Implements WPFControls.Messwert.IValue

#Region "IFrameLink"

    Public Property SelectedBackground As System.Windows.Media.Color
        Get
            Return myMouseFrame.SelectedBackground
        End Get
        Set(value As System.Windows.Media.Color)
            myMouseFrame.SelectedBackground = value
        End Set
    End Property

    Public Property SelectedBorderColor As System.Windows.Media.Color
        Get
            Return myMouseFrame.SelectedBorderColor
        End Get
        Set(value As System.Windows.Media.Color)
            myMouseFrame.SelectedBorderColor = value
        End Set
    End Property

    ''' <summary>
    ''' The link is made in both directions: the partner frame is pointed back at this control's
    ''' frame. The own slot is assigned again afterwards, so it still points at value even if
    ''' setting the partner changed it.
    ''' </summary>
    Public Property LinkedMouseFrame As WPFControls.MouseFrame
        Get
            Return myMouseFrame.LinkedMouseFrame
        End Get
        Set(value As WPFControls.MouseFrame)
            myMouseFrame.LinkedMouseFrame = value
            ' A Nothing value only clears the own slot; the previous partner is not touched and
            ' keeps its back-reference.
            If value IsNot Nothing Then
                value.LinkedMouseFrame = Me.MouseFrame
                myMouseFrame.LinkedMouseFrame = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works like LinkedMouseFrame but on the second slot, and pairs it with the partner's second
    ''' slot.
    ''' </summary>
    Public Property LinkedMouseFrame2 As WPFControls.MouseFrame
        Get
            Return myMouseFrame.LinkedMouseFrame2
        End Get
        Set(value As WPFControls.MouseFrame)
            myMouseFrame.LinkedMouseFrame2 = value
            If value IsNot Nothing Then
                value.LinkedMouseFrame2 = MouseFrame
                myMouseFrame.LinkedMouseFrame2 = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works like LinkedMouseFrame but on the third slot, and pairs it with the partner's third
    ''' slot.
    ''' </summary>
    Public Property LinkedMouseFrame3 As WPFControls.MouseFrame
        Get
            Return myMouseFrame.LinkedMouseFrame3
        End Get
        Set(value As WPFControls.MouseFrame)
            myMouseFrame.LinkedMouseFrame3 = value
            If value IsNot Nothing Then
                value.LinkedMouseFrame3 = Me.MouseFrame
                myMouseFrame.LinkedMouseFrame3 = value
            End If
        End Set
    End Property
#End Region

#Region "Messwert Weiterleitung"

    ''' <summary>
    ''' Each IValue member below reads and writes the inner Messwert directly; nothing here checks
    ''' or converts values, so they pass through as given.
    ''' </summary>
    Public Property ValueString As String Implements WPFControls.Messwert.IValue.ValueString
        Get
            Return Messwert.ValueString
        End Get
        Set(value As String)
            Messwert.ValueString = value
        End Set
    End Property

    Public Property Value As Double Implements WPFControls.Messwert.IValue.Value
        Get
            Return Messwert.Value
        End Get
        Set(value As Double)
            Messwert.Value = value
        End Set
    End Property

    Public Property MinValue As Double Implements WPFControls.Messwert.IValue.MinValue
        Get
            Return Messwert.MinValue
        End Get
        Set(value As Double)
            Messwert.MinValue = value
        End Set
    End Property

    Public Property MaxValue As Double Implements WPFControls.Messwert.IValue.MaxValue
        Get
            Return Messwert.MaxValue
        End Get
        Set(value As Double)
            Messwert.MaxValue = value
        End Set
    End Property

    Public Property NullFormat As String Implements WPFControls.Messwert.IValue.NullFormat
        Get
            Return Messwert.NullFormat
        End Get
        Set(value As String)
            Messwert.NullFormat = value
        End Set
    End Property

    Public Property MasterUnit As String Implements WPFControls.Messwert.IValue.MasterUnit
        Get
            Return Messwert.MasterUnit
        End Get
        Set(value As String)
            Messwert.MasterUnit = value
        End Set
    End Property

    Public Property OperatorChar As String Implements WPFControls.Messwert.IValue.OperatorChar
        Get
            Return Messwert.OperatorChar
        End Get
        Set(value As String)
            Messwert.OperatorChar = value
        End Set
    End Property

    Public Property K1 As String Implements WPFControls.Messwert.IValue.K1
        Get
            Return Messwert.K1
        End Get
        Set(value As String)
            Messwert.K1 = value
        End Set
    End Property

    Public Property K2 As String Implements WPFControls.Messwert.IValue.K2
        Get
            Return Messwert.K2
        End Get
        Set(value As String)
            Messwert.K2 = value
        End Set
    End Property

    Public Property FontSize1 As Double Implements WPFControls.Messwert.IValue.FontSize1
        Get
            Return Messwert.FontSize1
        End Get
        Set(value As Double)
            Messwert.FontSize1 = value
        End Set
    End Property

    Public Property FontSize2 As Double Implements WPFControls.Messwert.IValue.FontSize2
        Get
            Return Messwert.FontSize2
        End Get
        Set(value As Double)
            Messwert.FontSize2 = value
        End Set
    End Property

    Public Property MarginLow As Thickness Implements WPFControls.Messwert.IValue.MarginLow
        Get
            Return Messwert.MarginLow
        End Get
        Set(value As Thickness)
            Messwert.MarginLow = value
        End Set
    End Property

    Public Property SignificantDigits As Integer Implements WPFControls.Messwert.IValue.SignificantDigits
        Get
            Return Messwert.SignificantDigits
        End Get
        Set(value As Integer)
            Messwert.SignificantDigits = value
        End Set
    End Property

    Public Property MinWidthLeftSide As Double Implements WPFControls.Messwert.IValue.MinWidthLeftSide
        Get
            Return Messwert.MinWidthLeftSide
        End Get
        Set(value As Double)
            Messwert.MinWidthLeftSide = value
        End Set
    End Property

    Public Property MinWidthRightSide As Double Implements WPFControls.Messwert.IValue.MinWidthRightSide
        Get
            Return Messwert.MinWidthRightSide
        End Get
        Set(value As Double)
            Messwert.MinWidthRightSide = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns the inner frame so that other controls, such as Motor and NH2, can link their own
    ''' frames to it.
    ''' </summary>
    Public ReadOnly Property MouseFrame As WPFControls.MouseFrame
        Get
            Return myMouseFrame
        End Get
    End Property

#Region "New"
    ''' <summary>
    ''' The search starts at the element's parent, so passing a GebundenerMesswert itself returns
    ''' its nearest enclosing one, not the element. The function returns Nothing once the top of the
    ''' Parent chain is reached without a match.
    ''' </summary>
    Public Shared Function GetParentControl(ByVal fe As System.Windows.FrameworkElement) As GebundenerMesswert
        Do
            fe = fe.Parent
            ' TypeOf on Nothing is False, so reaching the root ends the loop through the While
            ' test rather than through a match.
            If TypeOf fe Is GebundenerMesswert Then
                Return fe
            End If
        Loop While fe IsNot Nothing

        Return Nothing
    End Function

    ''' <summary>
    ''' InitializeComponent has to run first, because every property delegates to the Messwert and
    ''' myMouseFrame elements it creates.
    ''' </summary>
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()


        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

#End Region

End Class
