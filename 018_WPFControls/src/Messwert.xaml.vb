' Shows one measured quantity as a row of text elements: the labels K1 and K2, an operator, the
' value, its unit and an exponent. Each setting is stored in a dependency property, and its CLR
' setter either copies the setting onto an element or calls update, which rebuilds the operator,
' value, unit and exponent texts together. XAML and bindings call SetValue without going through
' the CLR setter, so Me_LayoutUpdated re-applies every setting and calls update on each layout
' pass. update shows one of three things: a literal ValueString, the NullFormat placeholder when
' Value is NaN, or a number whose out-of-range values are replaced by their bound, with scaling
' and formatting left to clsTools.
Imports System.ComponentModel
Imports System.Windows
Imports SyviNor

Public Class Messwert
    Implements Messwert.IValue

    'Properties
    Public Shared PropertyValueString As DependencyProperty = DependencyProperty.Register("ValueString", _
                                                                                            GetType(String), _
                                                                                            GetType(Messwert), _
                                                                                            New PropertyMetadata(""))
    ''' <summary>
    ''' Value, MinValue and MaxValue default to NaN. For Value, NaN means there is no reading, so
    ''' update shows NullFormat. For a bound, NaN means there is no limit, so SetOperatorWertEinheit
    ''' skips that comparison.
    ''' </summary>
    Public Shared PropertyValue As DependencyProperty = DependencyProperty.Register("Value", _
                                                                                    GetType(Double), _
                                                                                    GetType(Messwert), _
                                                                                    New PropertyMetadata(Double.NaN))
    Public Shared PropertyMinValue As DependencyProperty = DependencyProperty.Register("MinValue", _
                                                                                    GetType(Double), _
                                                                                    GetType(Messwert), _
                                                                                    New PropertyMetadata(Double.NaN))
    Public Shared PropertyMaxValue As DependencyProperty = DependencyProperty.Register("MaxValue", _
                                                                                    GetType(Double), _
                                                                                    GetType(Messwert), _
                                                                                    New PropertyMetadata(Double.NaN))
    Public Shared PropertyNullFormat As DependencyProperty = DependencyProperty.Register("NullFormat", _
                                                                                            GetType(String), _
                                                                                            GetType(Messwert), _
                                                                                            New PropertyMetadata(""))
    Public Shared MasterUnitProperty As DependencyProperty = DependencyProperty.Register("MasterUnit", _
                                                                                         GetType(String), _
                                                                                         GetType(Messwert), _
                                                                                         New PropertyMetadata(""))
    ''' <summary>
    ''' The default "=" is the only operator for which SetOperatorWertEinheit compares Value with
    ''' MinValue and MaxValue. Any other operator is shown as given, next to the unclamped value.
    ''' </summary>
    Public Shared PropertyOperatorChar As DependencyProperty = DependencyProperty.Register("OperatorChar", _
                                                                                            GetType(String), _
                                                                                            GetType(Messwert), _
                                                                                            New PropertyMetadata("="))
    ''' <summary>
    ''' With the default Power of 1, PowerText is empty. When a unit is shown, Power is also passed
    ''' to clsTools.SkalaEinheit.
    ''' </summary>
    Public Shared PropertyPower As DependencyProperty = DependencyProperty.Register("Power", _
                                                                                    GetType(Integer), _
                                                                                    GetType(Messwert), _
                                                                                    New PropertyMetadata(1))
    Public Shared PropertyK1 As DependencyProperty = DependencyProperty.Register("K1", _
                                                                                  GetType(String), _
                                                                                  GetType(Messwert), _
                                                                                  New PropertyMetadata("K1"))
    Public Shared PropertyK2 As DependencyProperty = DependencyProperty.Register("K2", _
                                                                                  GetType(String), _
                                                                                  GetType(Messwert), _
                                                                                  New PropertyMetadata("K2"))
    ''' <summary>
    ''' SignificantDigits and NullwertGrenze are both passed to clsTools.FormatSignifikant for every
    ''' number that SetWertEinheit shows.
    ''' </summary>
    Public Shared PropertySignificantDigits As DependencyProperty = DependencyProperty.Register("SignificantDigits", _
                                                                                                GetType(Integer), _
                                                                                                GetType(Messwert), _
                                                                                                New PropertyMetadata(3))
    ''' <summary>
    ''' Double defaults are written as 12R, 10R and 0R because a dependency property rejects a
    ''' default value whose type differs from the registered type, and a plain 12 would be an
    ''' Integer.
    ''' </summary>
    Public Shared FontSize1Property As DependencyProperty = DependencyProperty.Register("FontSize1", _
                                                                                        GetType(Double), _
                                                                                        GetType(Messwert), _
                                                                                        New PropertyMetadata(12R))
    Public Shared FontSize2Property As DependencyProperty = DependencyProperty.Register("FontSize2", _
                                                                                        GetType(Double), _
                                                                                        GetType(Messwert), _
                                                                                        New PropertyMetadata(10R))
    ''' <summary>
    ''' By default, txtK2 gets a top margin of 4 and txtPower a top margin of -3. The operator gets
    ''' 5 on both sides and the unit 5 on its left. The setters and Me_LayoutUpdated apply these
    ''' margins to the elements.
    ''' </summary>
    Public Shared MarginLowProperty As DependencyProperty = DependencyProperty.Register("MarginLow", _
                                                                                       GetType(Thickness), _
                                                                                       GetType(Messwert), _
                                                                                       New PropertyMetadata(New Thickness(0, 4, 0, 0)))
    Public Shared MarginHighProperty As DependencyProperty = DependencyProperty.Register("MarginHigh", _
                                                                                         GetType(Thickness), _
                                                                                         GetType(Messwert), _
                                                                                         New PropertyMetadata(New Thickness(0, -3, 0, 0)))
    Public Shared MarginOperatorProperty As DependencyProperty = DependencyProperty.Register("MarginOperator", _
                                                                                         GetType(Thickness), _
                                                                                         GetType(Messwert), _
                                                                                         New PropertyMetadata(New Thickness(5, 0, 5, 0)))
    Public Shared MarginUnitProperty As DependencyProperty = DependencyProperty.Register("MarginUnit", _
                                                                                         GetType(Thickness), _
                                                                                         GetType(Messwert), _
                                                                                         New PropertyMetadata(New Thickness(5, 0, 0, 0)))
    ''' <summary>
    ''' This value is passed unchanged to clsTools.SkalaEinheit whenever MasterUnit is set. Setting
    ''' it calls update, so the unit text is recomputed.
    ''' </summary>
    Public Shared EinheitUnzulPraeffixProperty As DependencyProperty = DependencyProperty.Register("EinheitUnzulPraeffix", _
                                                                                                    GetType(String), _
                                                                                                    GetType(Messwert), _
                                                                                                    New PropertyMetadata(""))
    ''' <summary>
    ''' When True, the ValueString and NaN branches of update leave txtUnit untouched, so whatever
    ''' unit text was last written stays visible. When False, those branches clear it.
    ''' </summary>
    Public Shared EinheitImmerAnzeigenProperty As DependencyProperty = DependencyProperty.Register("EinheitImmerAnzeigen", _
                                                                                                    GetType(Boolean), _
                                                                                                    GetType(Messwert), _
                                                                                                    New PropertyMetadata(False))

    Public Shared MinWidthLeftSideProperty As DependencyProperty = DependencyProperty.Register("MinWidthLeftSide", _
                                                                                               GetType(Double), _
                                                                                               GetType(Messwert), _
                                                                                               New PropertyMetadata(0R))
    Public Shared MinWidthRightSideProperty As DependencyProperty = DependencyProperty.Register("MinWidthRightSide", _
                                                                                                GetType(Double), _
                                                                                                GetType(Messwert), _
                                                                                                New PropertyMetadata(0R))
    ''' <summary>
    ''' Both sides align right by default. The MinWidth and HorizontalAlignment settings go to
    ''' partLeft and partRight, not to the control itself.
    ''' </summary>
    Public Shared HorizontalAlignmentLeftSideProperty As DependencyProperty = DependencyProperty.Register("HorizontalAlignmentLeftSide", _
                                                                                                          GetType(HorizontalAlignment), _
                                                                                                          GetType(Messwert), _
                                                                                                          New PropertyMetadata(HorizontalAlignment.Right))
    Public Shared HorizontalAlignmentRightSideProperty As DependencyProperty = DependencyProperty.Register("HorizontalAlignmentRightSide", _
                                                                                                           GetType(HorizontalAlignment), _
                                                                                                           GetType(Messwert), _
                                                                                                           New PropertyMetadata(HorizontalAlignment.Right))

    ''' <summary>
    ''' NullwertGrenze is used only as the third argument of clsTools.FormatSignifikant in
    ''' SetWertEinheit.
    ''' </summary>
    Public Shared NullwertGrenzeProperty As DependencyProperty = DependencyProperty.Register("NullwertGrenze", _
                                                                                                           GetType(Double), _
                                                                                                           GetType(Messwert), _
                                                                                                           New PropertyMetadata(0R))

    ''' <summary> Möglicher Wert der Anzeige </summary>
    Public Property ValueString() As String Implements IValue.ValueString
        Set(ByVal value As String)
            SetValue(PropertyValueString, value)
            update()
        End Set
        Get
            Return GetValue(PropertyValueString)
        End Get
    End Property

    ''' <summary> Wert der Anzeige </summary>
    Public Property Value() As Double Implements IValue.Value
        Set(ByVal value As Double)
            ' While ValueString is non-empty, a new Value changes nothing visible, because update
            ' shows the text instead. Clear ValueString to display the number.
            SetValue(PropertyValue, value)
            update()
        End Set
        Get
            Return GetValue(PropertyValue)
        End Get
    End Property

    ''' <summary> Minimalwert </summary>
    Public Property MinValue() As Double Implements IValue.MinValue
        Set(ByVal value As Double)
            SetValue(PropertyMinValue, value)
            update()
        End Set
        Get
            Return GetValue(PropertyMinValue)
        End Get
    End Property

    ''' <summary> Maximalwert </summary>
    Public Property MaxValue() As Double Implements IValue.MaxValue
        Set(ByVal value As Double)
            SetValue(PropertyMaxValue, value)
            update()
        End Set
        Get
            Return GetValue(PropertyMaxValue)
        End Get
    End Property


    ''' <summary> Format des Nullwertes </summary>
    Public Property NullFormat() As String Implements IValue.NullFormat
        Set(ByVal value As String)
            SetValue(PropertyNullFormat, value)
            update()
        End Set
        Get
            Return GetValue(PropertyNullFormat)
        End Get
    End Property

    ''' <summary> Grundeinheit der physikalischen Größe (SI-Einhheit) </summary>
    Public Property MasterUnit() As String Implements IValue.MasterUnit
        Set(ByVal value As String)
            ' An empty MasterUnit turns off unit handling: SetWertEinheit then clears txtUnit and
            ' formats the value unscaled, with a factor of 1.
            SetValue(MasterUnitProperty, value)
            update()
        End Set
        Get
            Return GetValue(MasterUnitProperty)
        End Get
    End Property

    ''' <summary> Operator zwischen Wert und Einheit </summary>
    Public Property OperatorChar() As String Implements IValue.OperatorChar
        Set(ByVal value As String)
            SetValue(PropertyOperatorChar, value)
            ' This direct write is immediately replaced by update, which may show "<" or ">"
            ' instead when Value lies outside MinValue or MaxValue.
            txtOperator.Text = value
            update()
        End Set
        Get
            Return GetValue(PropertyOperatorChar)
        End Get
    End Property

    ''' <summary> Exponent des Wertes </summary>
    Public Property Power() As Integer
        Set(ByVal value As Integer)
            SetValue(PropertyPower, value)
            ' SetValue must come first because update shows PowerText, which reads Power, along
            ' with the current ValueString and Value.
            update()
        End Set
        Get
            Return GetValue(PropertyPower)
        End Get
    End Property

    ''' <summary> Basiskomponente 1 </summary>
    Public Property K1() As String Implements IValue.K1
        Set(ByVal value As String)
            ' K1 and K2 affect only their own labels, so their setters write the label directly
            ' and skip update.
            SetValue(PropertyK1, value)
            txtK1.Text = value
        End Set
        Get
            Return GetValue(PropertyK1)
        End Get
    End Property

    ''' <summary> Basiskomponente 2 </summary>
    Public Property K2() As String Implements IValue.K2
        Set(ByVal value As String)
            SetValue(PropertyK2, value)
            txtK2.Text = value
        End Set
        Get
            Return GetValue(PropertyK2)
        End Get
    End Property

    ''' <summary> gewählte Größe zu FontSize1 </summary>
    Public Property FontSize1() As Double Implements IValue.FontSize1
        Set(ByVal value As Double)
            ' FontSize1 sizes K1, the value, the operator and the unit, while FontSize2 sizes only
            ' K2 and the exponent.
            SetValue(FontSize1Property, value)
            txtK1.FontSize = value
            txtValue.FontSize = value
            txtOperator.FontSize = value
            txtUnit.FontSize = value
        End Set
        Get
            Return GetValue(FontSize1Property)
        End Get
    End Property

    ''' <summary> gewählte Größe zu FontSize2 </summary>
    Public Property FontSize2() As Double Implements IValue.FontSize2
        Set(ByVal value As Double)
            SetValue(FontSize2Property, value)
            txtK2.FontSize = value
            txtPower.FontSize = value
        End Set
        Get
            Return GetValue(FontSize2Property)
        End Get
    End Property
    ''' <summary> Anzahl der signifikanten Stellen </summary>
    Public Property SignificantDigits() As Integer Implements IValue.SignificantDigits
        Set(ByVal value As Integer)
            SetValue(PropertySignificantDigits, value)
            update()
        End Set
        Get
            Return GetValue(PropertySignificantDigits)
        End Get
    End Property
    ''' <summary> Abstand Kleiner </summary>
    Public Property MarginLow() As Thickness Implements IValue.MarginLow
        Set(ByVal value As Thickness)
            SetValue(MarginLowProperty, value)
            txtK2.Margin = value
        End Set
        Get
            Dim tmp As Object = GetValue(MarginLowProperty)
            ' Thickness is a structure, so Return Nothing here yields a Thickness with all sides
            ' zero rather than a null reference.
            If tmp Is Nothing Then Return Nothing
            Return CType(tmp, Thickness)
        End Get
    End Property
    ''' <summary> Abstand Exponent </summary>
    Public Property MarginHigh() As Thickness
        Set(ByVal value As Thickness)
            SetValue(MarginHighProperty, value)
            txtPower.Margin = value
        End Set
        Get
            Dim tmp As Object = GetValue(MarginHighProperty)
            If tmp Is Nothing Then Return Nothing
            Return CType(tmp, Thickness)
        End Get
    End Property
    ''' <summary> Abstand Operator </summary>
    Public Property MarginOperator() As Thickness
        Set(ByVal value As Thickness)
            SetValue(MarginOperatorProperty, value)
            txtOperator.Margin = value
        End Set
        Get
            Dim tmp As Object = GetValue(MarginOperatorProperty)
            If tmp Is Nothing Then Return Nothing
            Return CType(tmp, Thickness)
        End Get
    End Property
    ''' <summary> Abstand Unit </summary>
    Public Property MarginUnit() As Thickness
        Set(ByVal value As Thickness)
            SetValue(MarginUnitProperty, value)
            txtUnit.Margin = value
        End Set
        Get
            Dim tmp As Object = GetValue(MarginUnitProperty)
            If tmp Is Nothing Then Return Nothing
            Return CType(tmp, Thickness)
        End Get
    End Property

    ''' <summary> Präffix der unzulässigen Einheit </summary>
    Public Property EinheitUnzulPraeffix() As String
        Set(ByVal value As String)
            SetValue(EinheitUnzulPraeffixProperty, value)
            update()
        End Set
        Get
            Return CStr(GetValue(EinheitUnzulPraeffixProperty))
        End Get
    End Property

    ''' <summary> Einheit immer Anzeigen </summary>
    Public Property EinheitImmerAnzeigen() As Boolean
        Set(ByVal value As Boolean)
            SetValue(EinheitImmerAnzeigenProperty, value)
            update()
        End Set
        Get
            Return CBool(GetValue(EinheitImmerAnzeigenProperty))
        End Get
    End Property

    ''' <summary> Mindestbreite der linken Seite </summary>
    Public Property MinWidthLeftSide() As Double Implements IValue.MinWidthLeftSide
        Set(ByVal value As Double)
            SetValue(MinWidthLeftSideProperty, value)
            partLeft.MinWidth = value
        End Set
        Get
            Return GetValue(MinWidthLeftSideProperty)
        End Get
    End Property
    ''' <summary> Mindestbreite der rechten Seite </summary>
    Public Property MinWidthRightSide() As Double Implements IValue.MinWidthRightSide
        Set(ByVal value As Double)
            SetValue(MinWidthRightSideProperty, value)
            partRight.MinWidth = value
        End Set
        Get
            Return GetValue(MinWidthRightSideProperty)
        End Get
    End Property

    ''' <summary> Horizontale Anordnung der linken Seite </summary>
    Public Property HorizontalAlignmentLeftSide() As HorizontalAlignment
        Set(ByVal value As HorizontalAlignment)
            SetValue(HorizontalAlignmentLeftSideProperty, value)
            partLeft.HorizontalAlignment = value
        End Set
        Get
            Return GetValue(HorizontalAlignmentLeftSideProperty)
        End Get
    End Property

    ''' <summary> Horizontale Anordnung der rechten Seite </summary>
    Public Property HorizontalAlignmentRightSide() As HorizontalAlignment
        Set(ByVal value As HorizontalAlignment)
            SetValue(HorizontalAlignmentRightSideProperty, value)
            partRight.HorizontalAlignment = value
        End Set
        Get
            Return GetValue(HorizontalAlignmentRightSideProperty)
        End Get
    End Property
    ''' <summary> Grenze für den Nullwert </summary>
    Public Property NullwertGrenze() As Double
        Set(ByVal value As Double)
            SetValue(NullwertGrenzeProperty, value)
            update()
        End Set
        Get
            Return GetValue(NullwertGrenzeProperty)
        End Get
    End Property

    ''' <summary>
    ''' Wert is a String although every caller passes a Double. The Double is converted to text on
    ''' the way in, and converted back to a Double for Wert / factor.
    ''' </summary>
    Private Sub SetWertEinheit(ByVal Wert As String)
        Dim factor As Double = 1.0
        If Not String.IsNullOrEmpty(MasterUnit) Then
            Dim Einheit As String = Nothing
            ' Einheit and factor start as Nothing and 1.0 and are read after this call. txtUnit
            ' shows Einheit followed by MasterUnit, and the number is divided by factor; for
            ' example, a factor of 1000 turns 2500 into 2.5 before formatting.
            clsTools.SkalaEinheit(Wert, Einheit, factor, EinheitUnzulPraeffix, Power)
            txtUnit.Text = Einheit & MasterUnit
        Else
            txtUnit.Text = ""
        End If
        txtValue.Text = clsTools.FormatSignifikant(Wert / factor, SignificantDigits, NullwertGrenze)
    End Sub
    ''' <summary>
    ''' Decides operator and number for a Value that is not NaN. Below MinValue, the bound is shown
    ''' with "&lt;" (Value 0.2 and MinValue 0.5 give "&lt; 0.5"). Above MaxValue, the bound is shown
    ''' with "&gt;". MinValue is tested first.
    ''' </summary>
    Private Sub SetOperatorWertEinheit()
        Try
            ' A Value of 0 bypasses both range checks, so with MinValue 1 it is still shown with
            ' "=" and its own value, not as "< 1".
            If OperatorChar = "=" AndAlso Value <> 0 Then
                If Not Double.IsNaN(MinValue) AndAlso Value < MinValue Then
                    ' Infinite values are shown as a symbol with "=" and no unit instead of being
                    ' replaced by the bound; for example, -∞ with MinValue 0 reads "= -∞".
                    If Double.IsNegativeInfinity(Value) Then
                        txtOperator.Text = "="
                        txtValue.Text = "-∞"
                        txtUnit.Text = ""
                    Else
                        txtOperator.Text = "<"
                        SetWertEinheit(MinValue)
                    End If
                    ' Return skips the general path below, which would otherwise overwrite the
                    ' operator with OperatorChar and show the raw Value instead of the bound.
                    Return
                End If
                If Not Double.IsNaN(MaxValue) AndAlso Value > MaxValue Then
                    If Double.IsPositiveInfinity(Value) Then
                        txtOperator.Text = "="
                        txtValue.Text = "∞"
                        txtUnit.Text = ""
                    Else
                        txtOperator.Text = ">"
                        SetWertEinheit(MaxValue)
                    End If
                    Return
                End If
            End If
            ' This line is reached when no bound is crossed, when OperatorChar is not "=", or when
            ' Value is 0. OperatorChar and Value itself are shown.
            txtOperator.Text = OperatorChar
            SetWertEinheit(Value)
        Catch ex As Exception
            ' The exception is reported through AppError.Message with False. Any texts written
            ' before the failure stay on screen.
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary> Aktuallisierung der Anzeige neu Zeichen </summary>
    Private Sub update()
        Try
            ' The exponent text is refreshed first in every branch. PowerText returns empty in the
            ' ValueString and NaN cases, so no old exponent remains next to a placeholder or
            ' literal text.
            txtPower.Text = PowerText
            ' ValueString is checked before Value, so a non-empty ValueString wins even when Value
            ' holds a number.
            If String.IsNullOrEmpty(ValueString) Then
                If Double.IsNaN(Value) Then
                    ' NaN is the no-reading state: the operator is still shown, the value text
                    ' becomes NullFormat, and no range check or scaling runs.
                    txtOperator.Text = OperatorChar
                    txtValue.Text = NullFormat
                    If Not EinheitImmerAnzeigen Then txtUnit.Text = ""
                Else
                    SetOperatorWertEinheit()
                End If
            Else
                ' Text in ValueString is never compared with the bounds, so the plain OperatorChar
                ' is shown rather than "<" or ">".
                txtOperator.Text = OperatorChar
                txtValue.Text = ValueString
                If Not EinheitImmerAnzeigen Then txtUnit.Text = ""
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary> Einstellen der Kontrols bei jeder Veränderung der Grafik </summary>
    Private Sub Me_LayoutUpdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LayoutUpdated
        ' LayoutUpdated is raised after layout passes of the whole visual tree, not only of this
        ' control, so these assignments run often and usually write unchanged values. update comes
        ' last so its texts use the settings just copied.
        Try
            txtK1.Text = K1
            txtK2.Text = K2
            txtK1.FontSize = FontSize1
            txtValue.FontSize = FontSize1
            txtOperator.FontSize = FontSize1
            txtUnit.FontSize = FontSize1
            txtK2.FontSize = FontSize2
            txtPower.FontSize = FontSize2
            txtK2.Margin = MarginLow
            txtPower.Margin = MarginHigh
            txtOperator.Margin = MarginOperator
            txtUnit.Margin = MarginUnit
            partLeft.MinWidth = MinWidthLeftSide
            partRight.MinWidth = MinWidthRightSide
            partLeft.HorizontalAlignment = HorizontalAlignmentLeftSide
            partRight.HorizontalAlignment = HorizontalAlignmentRightSide
            update()
        Catch ex As Exception
            ' Inside the XAML designer, exceptions are ignored; at run time they go to
            ' AppError.Message.
            If Not DesignerProperties.GetIsInDesignMode(Me) Then AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary> Anzeigetext des Exponenten </summary>
    Public ReadOnly Property PowerText() As String
        Get
            ' The exponent is non-empty only in the numeric case, where ValueString is empty and
            ' Value is not NaN, and only when Power is not 1. For example, Power 2 gives "2",
            ' Power -1 gives "-1", and Power 1 gives an empty string.
            If String.IsNullOrEmpty(ValueString) AndAlso Not Double.IsNaN(Value) Then
                If Power = 1 Then Return ""
                Return Power.ToString
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Messwert implements this, so setting a member through the interface also runs its setter.
    ''' </summary>
    Public Interface IValue
        ''' <summary>
        ''' IValue covers 15 members. Power, MarginHigh, MarginOperator, MarginUnit, both
        ''' alignments, EinheitUnzulPraeffix, EinheitImmerAnzeigen and NullwertGrenze can be set
        ''' only through a Messwert reference.
        ''' </summary>
        Property ValueString() As String
        Property Value() As Double
        Property MinValue() As Double
        Property MaxValue() As Double
        Property NullFormat() As String
        Property MasterUnit() As String
        Property OperatorChar() As String
        Property K1() As String
        Property K2() As String
        Property FontSize1() As Double
        Property FontSize2() As Double
        Property MarginLow() As Thickness
        Property SignificantDigits() As Integer
        Property MinWidthLeftSide() As Double
        Property MinWidthRightSide() As Double
    End Interface

End Class
