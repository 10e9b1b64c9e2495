' Shows one measured value as a pointer on a MesswertAnzeigeBogen arc plus a formatted text line,
' and exposes its inner text blocks so callers can set the title and labels. Setting Value or
' ValueFormat calls update immediately. For a missing value, update hides both the text and the
' pointer. Otherwise it moves the pointer and writes a comparison sign, the clamped value and the
' arc's title into txtWert.
Imports System.Windows.Controls

Public Class MesswertInstrument

#Region "Properties"
    Public ReadOnly Property Titel As TextBlock
        Get
            Return InstrumentTitel
        End Get
    End Property

    Public ReadOnly Property Kennung1 As TextBlock
        Get
            Return txtKennung1
        End Get
    End Property
    Public ReadOnly Property Kennung2 As TextBlock
        Get
            Return txtKennung2
        End Get
    End Property

    Public ReadOnly Property Wert As TextBlock
        Get
            Return txtWert
        End Get
    End Property

    Public ReadOnly Property MesswertAnzeigeBogen As WPFControls.MesswertAnzeigeBogen
        Get
            Return MesswertAnzeige
        End Get
    End Property

    Private _valCur As Nullable(Of Double) = Nothing
    Public Property Value As Nullable(Of Double)
        Set(ByVal value As Nullable(Of Double))
            _valCur = value
            Me.update()
        End Set
        Get
            Return _valCur
        End Get
    End Property

    ''' <summary>
    ''' The placeholders are filled in this order: {0} the comparison sign, {1} the displayed
    ''' number, {2} the arc's Title.
    ''' </summary>
    Private _valFormat As String = " {0} {1} {2}"
    Public Property ValueFormat As String
        Set(ByVal value As String)
            _valFormat = value
            Me.update()
        End Set
        Get
            Return _valFormat
        End Get
    End Property
#End Region

#Region "New"
    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub
#End Region

    Private Sub update()
        With MesswertAnzeigeBogen
            ' The pointer is hidden by setting its stroke to zero, so the arc keeps its previous
            ' Value while nothing is shown.
            If Value Is Nothing Then
                txtWert.Visibility = Windows.Visibility.Collapsed
                .StrokeThicknessZeiger = 0
                txtWert.Text = ""
            Else
                txtWert.Visibility = Windows.Visibility.Visible
                .Value = Value.Value
                .StrokeThicknessZeiger = 2


                Dim sign As String
                ' The value is clamped into the arc's MinValue..MaxValue range before formatting;
                ' for example, 150 with MaxValue 100 is formatted as 100.
                Dim valDisplay As String = SyviNor.clsTools.FormatSignifikant(Math.Max(.MinValue, Math.Min(.MaxValue, Value.Value)), 3, 1.0E-20)

                ' Zero gives "= 0". Anything below 0.1, including negative values, gives "< 0.1".
                ' Values above MaxValue give ">" with the clamped number; for example, 0.05 shows
                ' "< 0.1".
                If .Value = 0 Then
                    sign = "="
                    valDisplay = 0
                ElseIf .Value < 0.1 Then
                    sign = "<"
                    valDisplay = 0.1
                ElseIf .MaxValue < Value Then
                    sign = ">"
                Else
                    sign = "="
                End If

                txtWert.Text = String.Format(ValueFormat, sign, valDisplay, .Title)
            End If

        End With
    End Sub


End Class
