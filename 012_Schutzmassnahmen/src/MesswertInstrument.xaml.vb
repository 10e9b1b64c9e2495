' Displays a measured value on a MesswertAnzeigeBogen gauge together with a text label. Setting
' Value or ValueFormat redraws at once through update. A Nothing value hides the label and draws
' the pointer with zero thickness. Otherwise the label joins a relation sign, the value limited to
' the gauge range and the gauge title through ValueFormat.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports InstromKernel
Imports WPFControls
Imports SyviNor.clsTools

Partial Public Class MesswertInstrument

'Messwertanzeige mit Beschriftung

    Private _valCur As Double? = Nothing        'aktueller Wert (Nothing: Messwert nicht aktuell)
    ''' <summary>
    ''' Placeholders: {0} relation sign, {1} formatted value, {2} gauge title.
    ''' </summary>
    Private _valFormat As String = " {0} {1} {2}"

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
    Public ReadOnly Property Wert As TextBlock      'Messwert als Text mit Eindeutigkeitszeichen
        Get
            Return txtWert
        End Get
    End Property
    Public ReadOnly Property MesswertAnzeigeBogen As MesswertAnzeigeBogen
        Get
            Return MesswertAnzeige
        End Get
    End Property

    Public Property Value As Double?
        Get
            Return _valCur
        End Get
        Set(ByVal Wert As Double?)
            _valCur = Wert
            update()
        End Set
    End Property

    Public Property ValueFormat As String
        Get
            Return _valFormat
        End Get
        Set(ByVal Format As String)
            _valFormat = Format
            update()
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub update()
        With MesswertAnzeigeBogen
            If Value Is Nothing Then
                txtWert.Visibility = Windows.Visibility.Collapsed
                .StrokeThicknessZeiger = 0
                txtWert.Text = ""
            Else
                txtWert.Visibility = Windows.Visibility.Visible
                .Value = Value
                .StrokeThicknessZeiger = 2
                'Label unten mit Eindeutigkeitszeichen versehen:
                Dim valText As String = FormatSignifikant(Math.Max(.MinValue, Math.Min(.MaxValue, CDbl(Value))), 3, 1.0E-20)
                Dim eindeutigKen As String
                ' The zero and small-value tests read the gauge's Value, while the over-range test
                ' compares the original Value with MaxValue.
                If .Value = 0 Then
                    eindeutigKen = "="
                    valText = 0
                ' Any gauge value below 0.1, negative ones included, is shown as the sign "<"
                ' followed by 0.1 instead of its own digits.
                ElseIf .Value < 0.1 Then
                    eindeutigKen = "<"
                    valText = 0.1
                Else
                    If .MaxValue < Value Then eindeutigKen = ">" Else eindeutigKen = "="
                End If
                txtWert.Text = String.Format(ValueFormat, eindeutigKen, valText, .Title)
            End If
        End With
    End Sub

End Class
