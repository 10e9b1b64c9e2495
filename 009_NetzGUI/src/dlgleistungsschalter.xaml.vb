' Edits the protection settings of a clsLeistungsschalter object and plots its trip
' characteristics. On Loaded, the object's absolute values are copied into numeric up-down
' controls, and the currents are stored there as multiples of the reference current I_Bezug. Every
' later change to a value refreshes the labels and redraws the diagram. The diagram gets its
' curves as callbacks, Kurve_UMZ for a stepped curve and Kurve_AMZ for an inverse-time curve,
' which return points by index. Accept converts the control values back to absolute values and
' writes them into the object. The InitValue flag mutes the ValueChanged redraws while the
' controls are being filled.
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports WPFControls
Imports Netzeditor
Imports SyviNor
Imports InstromKernel

Class dlgleistungsschalter

#Region "Members"
    ''' <summary>
    ''' Must be set before the window is loaded. Update does nothing while it is Nothing, and
    ''' ButtonAccept_Click dereferences it without a check.
    ''' </summary>
    Public Property Leistungsschalter() As clsLeistungsschalter
        Get
            Return _Leistungsschalter
        End Get
        Set(ByVal value As clsLeistungsschalter)
            _Leistungsschalter = value
        End Set
    End Property
    Private _Leistungsschalter As clsLeistungsschalter
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' True when the object has no Zweig. In that case the vcc and bbc panels are collapsed on
    ''' load.
    ''' </summary>
    Private ReadOnly Property IstBaustromverteilerElement() As Boolean
        Get
            Return _Leistungsschalter.Zweig Is Nothing
        End Get
    End Property
    Public Sub New()

        ' Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' Called once from the Loaded handler, before Update fills in the values.
    ''' </summary>
    Private Sub InitTexte()

        Me.Title = clsETNetz.ClassIDName(clsDef.enmClassID.Leistungsschalter)
        GroupBoxKennlinie.Header = Anwendung.Translate("Kennlinie")
        GroupBoxTyp.Header = Anwendung.Translate("Typ")
        GroupBoxStrom.Header = Anwendung.Translate("Strom")
        Abschaltkurven.TitelX = Anwendung.Translate("Strom")
        Abschaltkurven.TitelY = Anwendung.Translate("Abschaltzeit")
        cbUnabMaxStrom.Content = Anwendung.Translate("Unabhängiger Maximalstrom Zeitschutz UMZ")
        cbAbMaxStrom.Content = Anwendung.Translate("Abhängiger Maximalstrom Zeitschutz AMZ")
        lblBemessungsstrom.Content = Anwendung.Translate("Bemessungsstrom  Ir")
        lblBezugsstrom.Content = Anwendung.Translate("Bezugsstrom  I0/Ir")
        lblI0.Content = Anwendung.Translate("I0") & " ="
        lblIgroesserI0.Content = Anwendung.Translate("I>/I0")
        lblIgroessergleich.Content = Anwendung.Translate("I>=")
        lbltgroesser.Content = Anwendung.Translate("t>")
        lblIvielgroesserI0.Content = Anwendung.Translate("I>>/I0")
        lblIvielgroessergleich.Content = Anwendung.Translate("I>>=")
        lbltvielgroesser.Content = Anwendung.Translate("t>>")
        lblalpha.Content = Anwendung.Translate("alpha")
        lblK.Content = Anwendung.Translate("K")
        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")

    End Sub

#Region "Abschaltkennlinie"
    ''' <summary>
    ''' Rebuilds the diagram from scratch. No curve is added if neither curve is defined or if
    ''' Skalierung fails. Each curve is registered as a KurvenWert delegate that yields one point
    ''' per index and returns False after its last point.
    ''' </summary>
    Private Sub Abschaltkurven_Definieren()
        With Abschaltkurven
            .ClearKurven()
            If Kurve_UMZ_Definiert OrElse Kurve_AMZ_Definiert Then
                If Skalierung() Then
                    If Kurve_UMZ_Definiert Then
                        .AddKurve(New Diagramm.KurvenWert(AddressOf Kurve_UMZ), New SolidColorBrush(System.Windows.Media.Colors.Green), 3, Nothing)
                    End If
                    If Kurve_AMZ_Definiert Then
                        .AddKurve(New Diagramm.KurvenWert(AddressOf Kurve_AMZ), New SolidColorBrush(System.Windows.Media.Colors.Blue), 3, Nothing)
                    End If
                End If
            End If
        End With
    End Sub
    Private ReadOnly Property Kurve_UMZ_Definiert() As Boolean
        Get
            Return cbUnabMaxStrom.IsChecked
        End Get
    End Property
    ''' <summary>
    ''' Both Alpha and I_Bezug must be nonzero, because Kurve_AMZ divides by I_Bezug and raises
    ''' values to the power 1/Alpha.
    ''' </summary>
    Private ReadOnly Property Kurve_AMZ_Definiert() As Boolean
        Get

            Dim Alpha As Double = AMZ_Alpha_NumUpDown.Value()
            Return cbAbMaxStrom.IsChecked AndAlso Alpha <> 0 AndAlso I_Bezug <> 0
        End Get
    End Property
    ''' <summary>
    ''' The stepped curve has exactly 5 vertices, while the inverse-time curve is sampled at 300
    ''' points.
    ''' </summary>
    Private cAnzahlPunkte_UMZ As Int16 = 5
    Private cAnzahlPunkte_AMZ As Int16 = 300
    ''' <summary>
    ''' Set by Skalierung to the smallest and largest x of the defined curves.
    ''' </summary>
    Private Kurve_x_min As Double
    Private Kurve_x_max As Double

    ''' <summary>
    ''' Finds the x range by evaluating only the first and last point of each defined curve. This
    ''' works because x never decreases with the index in either curve. Any exception returns False,
    ''' which keeps Abschaltkurven_Definieren from adding curves.
    ''' </summary>
    Public Function Skalierung() As Boolean
        Try
            Dim x As Double
            Dim y As Double
            Dim Err As Double
            ' Start values chosen so that the first evaluated point overwrites both bounds.
            Kurve_x_min = 1.0E+30
            Kurve_x_max = 0

            If Kurve_UMZ_Definiert Then
                Kurve_UMZ(0, x, y, Err)
                If x < Kurve_x_min Then
                    Kurve_x_min = x
                End If
                If x > Kurve_x_max Then
                    Kurve_x_max = x
                End If
                Kurve_UMZ(cAnzahlPunkte_UMZ - 1, x, y, Err)
                If x < Kurve_x_min Then
                    Kurve_x_min = x
                End If
                If x > Kurve_x_max Then
                    Kurve_x_max = x
                End If
            End If

            If Kurve_AMZ_Definiert Then
                Kurve_AMZ(0, x, y, Err)
                If x < Kurve_x_min Then
                    Kurve_x_min = x
                End If
                If x > Kurve_x_max Then
                    Kurve_x_max = x
                End If
                Kurve_AMZ(cAnzahlPunkte_AMZ - 1, x, y, Err)
                If x < Kurve_x_min Then
                    Kurve_x_min = x
                End If
                If x > Kurve_x_max Then
                    Kurve_x_max = x
                End If
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the vertices of the stepped curve: down at Ix from yInfinity to tx, across to Ixx,
    ''' down to txx, then across to xInfinity. For example, with I_Bezug=100, Ix factor 1.2, Ixx
    ''' factor 5, tx=2 s and txx control 0.1, the points are (120,950), (120,2), (500,2), (500,0.1),
    ''' (1000,0.1), since xInfinity=Max(950,1000).
    ''' </summary>
    Public Function Kurve_UMZ(ByVal Index As Int32, ByRef Phys_x As Double, ByRef Phys_y As Double, ByRef Verbinden As Boolean) As Boolean
        Try
            If Index >= cAnzahlPunkte_UMZ Then Return False
            ' The open ends of the curve are placed at 950, or at twice Ixx or twice tx if that is
            ' larger, so the last segment always extends past the final step.
            Dim yInfinity As Double = 950
            Dim xInfinity As Double = 950
            xInfinity = Max(xInfinity, UMZ_Ixx + UMZ_Ixx)
            yInfinity = Max(yInfinity, UMZ_tx_s + UMZ_tx_s)

            Select Case Index
                Case 0
                    Phys_x = UMZ_Ix
                    Phys_y = yInfinity
                Case 1
                    Phys_x = UMZ_Ix
                    Phys_y = UMZ_tx_s
                Case 2
                    Phys_x = UMZ_Ixx
                    Phys_y = UMZ_tx_s
                Case 3
                    Phys_x = UMZ_Ixx
                    ' UMZ_txx_ms is in milliseconds, so dividing by 1000 gives seconds, the same
                    ' unit as UMZ_tx_s.
                    Phys_y = UMZ_txx_ms / 1000
                Case 4
                    Phys_x = xInfinity
                    Phys_y = UMZ_txx_ms / 1000
                Case Else
                    Return False
            End Select
            Verbinden = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Samples the inverse-time curve t = K / ((I/I0)^Alpha - 1), with I0 = I_Bezug. Index 0 is at
    ''' xStart, and each further index adds (xInfinity - I_Bezug)/300. Because x always stays above
    ''' I_Bezug, the denominator stays positive for positive Alpha and K.
    ''' </summary>
    Public Function Kurve_AMZ(ByVal Index As Int32, ByRef Phys_x As Double, ByRef Phys_y As Double, ByRef Verbinden As Boolean) As Boolean
        Try
            If Index >= cAnzahlPunkte_AMZ Then Return False
            Dim yInfinity As Double = 950
            Dim xInfinity As Double = 950
            xInfinity = Max(xInfinity, UMZ_Ixx + UMZ_Ixx)
            yInfinity = Max(yInfinity, UMZ_tx_s + UMZ_tx_s)
            Dim Alpha As Double = AMZ_Alpha_NumUpDown.Value()
            Dim Konstante As Double = AMZ_k_NumUpDown.Value()
            ' Equals I_Bezug*(K/1000+1)^(1/Alpha), which is the current at which the formula gives
            ' exactly t = 1000. For example, I_Bezug=100, Alpha=2, K=80 gives xStart≈103.92, and
            ' at that point t = 80/(1.08-1) = 1000.
            Dim xStart As Double = (((Konstante / 1000) + 1) * I_Bezug ^ Alpha) ^ (1 / Alpha)
            ' xInfinity is the largest of 950, 2*UMZ_Ixx and 2*I_Bezug, so both curves end in a
            ' comparable range.
            xInfinity = Max(xInfinity, I_Bezug + I_Bezug)

            Phys_x = xStart + (xInfinity - I_Bezug) / cAnzahlPunkte_AMZ * Index
            Phys_y = Konstante / ((Phys_x / I_Bezug) ^ Alpha - 1)
            Verbinden = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Errors from building or drawing are shown through AppError.Message and turned into a False
    ''' result instead of being passed on.
    ''' </summary>
    Private Function ZeichneKennlinie() As Boolean
        Try
            Abschaltkurven_Definieren()
            Abschaltkurven.Zeichnen()
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function
#End Region


    Private Property I_Bemessung() As Double
        Get
            Return I_Bemessung_NumUpDown.Value
        End Get
        Set(ByVal value As Double)
            I_Bemessung_NumUpDown.Value = value
        End Set
    End Property

    Private Property I_Relativ() As Double
        Get
            Return I_relativ_NumUpDown.Value
        End Get
        Set(ByVal value As Double)
            I_relativ_NumUpDown.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The absolute reference current, computed as the ratio control times the rated current. For
    ''' example, 1.25 * 400 gives 500.
    ''' </summary>
    Public ReadOnly Property I_Bezug() As Double
        Get
            Return I_Relativ * I_Bemessung
        End Get
    End Property

    ''' <summary>
    ''' The control holds a multiple of I_Bezug, and the property works in absolute units. For
    ''' example, with I_Bezug=200 a control value of 1.5 reads as 300. Because the setter divides by
    ''' I_Bezug, I_Bemessung and I_Relativ must be set first.
    ''' </summary>
    Private Property UMZ_Ix() As Double
        Get
            Return UMZ_Ix_NumUpDown.Value * I_Bezug
        End Get
        Set(ByVal value As Double)
            UMZ_Ix_NumUpDown.Value = value / I_Bezug
        End Set
    End Property

    Private Property UMZ_tx_s() As Double
        Get
            Return UMZ_tx_s_NumUpDown.Value
        End Get
        Set(ByVal value As Double)
            UMZ_tx_s_NumUpDown.Value = value
        End Set
    End Property

    Private Property UMZ_Ixx() As Double
        Get
            Return UMZ_Ixx_NumUpDown.Value * I_Bezug
        End Get
        Set(ByVal value As Double)
            UMZ_Ixx_NumUpDown.Value = value / I_Bezug
        End Set
    End Property

    ''' <summary>
    ''' The control holds seconds, and the property scales to and from milliseconds. For example, a
    ''' control value of 0.05 reads as 50.
    ''' </summary>
    Private Property UMZ_txx_ms() As Double
        Get
            Return UMZ_txx_ms_NumUpDown.Value * 1000
        End Get
        Set(ByVal value As Double)
            UMZ_txx_ms_NumUpDown.Value = value / 1000
        End Set
    End Property

    Private Property AMZ_Alpha() As Double
        Get
            Return AMZ_Alpha_NumUpDown.Value
        End Get
        Set(ByVal value As Double)
            AMZ_Alpha_NumUpDown.Value = value
        End Set
    End Property

    Private Property AMZ_k() As Double
        Get
            Return AMZ_k_NumUpDown.Value
        End Get
        Set(ByVal value As Double)
            AMZ_k_NumUpDown.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The two check boxes encode the four protection types. Both unchecked means schutzUndefiniert.
    ''' </summary>
    Private Property SchutzTyp() As clsLeistungsschalter.enmSchutzTyp
        Get
            If cbUnabMaxStrom.IsChecked Then
                If cbAbMaxStrom.IsChecked Then
                    Return clsLeistungsschalter.enmSchutzTyp.schutzUMZ_AMZ
                Else
                    Return clsLeistungsschalter.enmSchutzTyp.schutzUMZ
                End If
            ElseIf cbAbMaxStrom.IsChecked Then
                Return clsLeistungsschalter.enmSchutzTyp.schutzAMZ
            Else
                Return clsLeistungsschalter.enmSchutzTyp.schutzUndefiniert
            End If
        End Get
        Set(ByVal value As clsLeistungsschalter.enmSchutzTyp)
            ' Any value not listed here leaves both check boxes unchanged.
            Select Case value
                Case clsLeistungsschalter.enmSchutzTyp.schutzUndefiniert
                    cbUnabMaxStrom.IsChecked = False
                    cbAbMaxStrom.IsChecked = False
                Case clsLeistungsschalter.enmSchutzTyp.schutzUMZ
                    cbUnabMaxStrom.IsChecked = True
                    cbAbMaxStrom.IsChecked = False
                Case clsLeistungsschalter.enmSchutzTyp.schutzAMZ
                    cbUnabMaxStrom.IsChecked = False
                    cbAbMaxStrom.IsChecked = True
                Case clsLeistungsschalter.enmSchutzTyp.schutzUMZ_AMZ
                    cbUnabMaxStrom.IsChecked = True
                    cbAbMaxStrom.IsChecked = True
            End Select
        End Set
    End Property
#End Region

#Region "Init"
    ''' <summary>
    ''' True only while the Loaded handler runs. It stops the ValueChanged handlers from redrawing
    ''' after each control is filled, which would otherwise happen against a half-loaded I_Bezug.
    ''' </summary>
    Private InitValue As Boolean
    ''' <summary>
    ''' Runs only when called from Loaded, with InitValue set. The order of assignments matters:
    ''' I_Bemessung and I_Relativ must come first, because the UMZ_Ix and UMZ_Ixx setters divide by
    ''' the resulting I_Bezug.
    ''' </summary>
    Private Sub Update()
        Try

            If Not _Leistungsschalter Is Nothing And InitValue Then
                vcc.VerteilerObjekt = _Leistungsschalter
                bbc.Objekt = _Leistungsschalter
                With _Leistungsschalter
                    I_Bemessung = .Param_I_Bemessung
                    ' Turns the stored absolute reference current back into a ratio. For example,
                    ' Param_I_Bezug=500 and Param_I_Bemessung=400 give 1.25.
                    I_Relativ = .Param_I_Bezug / .Param_I_Bemessung
                    UMZ_Ix = .Param_UMZ_Ix
                    UMZ_tx_s = .Param_UMZ_tx_s
                    UMZ_Ixx = .Param_UMZ_Ixx
                    UMZ_txx_ms = .Param_UMZ_txx_ms
                    AMZ_Alpha = .Param_AMZ_Alpha
                    AMZ_k = .Param_AMZ_k
                    ' Setting the check boxes here can raise cbAbMaxStrom's Checked event, and
                    ' that handler redraws regardless of InitValue.
                    SchutzTyp = .Param_SchutzTyp
                End With
                Refresh()
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Enables each group of inputs according to its check box. It also shows the absolute values
    ''' of I0, I&gt; and I&gt;&gt; with three significant digits.
    ''' </summary>
    Private Sub Refresh()
        UMZ_Ix_NumUpDown.IsEnabled = cbUnabMaxStrom.IsChecked
        UMZ_tx_s_NumUpDown.IsEnabled = cbUnabMaxStrom.IsChecked
        UMZ_Ixx_NumUpDown.IsEnabled = cbUnabMaxStrom.IsChecked
        UMZ_txx_ms_NumUpDown.IsEnabled = cbUnabMaxStrom.IsChecked
        AMZ_Alpha_NumUpDown.IsEnabled = cbAbMaxStrom.IsChecked
        AMZ_k_NumUpDown.IsEnabled = cbAbMaxStrom.IsChecked
        lblI0Wert.Content = clsTools.FormatSignifikant(I_Bezug, 3, 0.00000000000000000001)
        lblIgroessergleichWert.Content = clsTools.FormatSignifikant(UMZ_Ix, 3, 0.00000000000000000001)
        lblIvielgroessergleichWert.Content = clsTools.FormatSignifikant(UMZ_Ixx, 3, 0.00000000000000000001)
    End Sub

    ''' <summary>
    ''' Stores the numeric value in the item's DataContext and shows Titel as the item's text.
    ''' </summary>
    Private Sub AddComboboxItem(ByVal cmb As ComboBox, ByVal Titel As String, ByVal Value As Double)
        Dim cmbItemKurzschluss As New ComboBoxItem
        cmbItemKurzschluss.Content = Titel
        cmbItemKurzschluss.DataContext = Value
        cmb.Items.Add(cmbItemKurzschluss)
    End Sub

#End Region

#Region "Events"
    ''' <summary>
    ''' Order of steps: set InitValue, set the captions, load the values, hide the vcc and bbc
    ''' panels for objects without a Zweig, then draw once. After that, InitValue is cleared so
    ''' later edits redraw.
    ''' </summary>
    Private Sub dlgLeistungsschalter_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try

            InitValue = True
            InitTexte()
            Update()
            If IstBaustromverteilerElement Then
                vcc.Visibility = System.Windows.Visibility.Collapsed
                bbc.Visibility = System.Windows.Visibility.Collapsed
            End If
            ZeichneKennlinie()
            InitValue = False
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        DialogResult = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' bbc accepts its changes before the parameters are written, and vcc accepts after. All
    ''' currents are written back as absolute values, and the time txx goes back in milliseconds.
    ''' DialogResult is set only if every step succeeds, and errors leave the window open.
    ''' </summary>
    Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        Try
            bbc.AcceptChanges()
            With _Leistungsschalter
                .Param_I_Bemessung = I_Bemessung
                ' Writes the absolute value computed from the ratio, not the ratio control itself.
                .Param_I_Bezug = I_Bezug
                .Param_UMZ_Ix = UMZ_Ix
                .Param_UMZ_tx_s = UMZ_tx_s
                .Param_UMZ_Ixx = UMZ_Ixx
                .Param_UMZ_txx_ms = UMZ_txx_ms
                .Param_AMZ_Alpha = AMZ_Alpha
                .Param_AMZ_k = AMZ_k
                .Param_SchutzTyp = SchutzTyp
            End With
            vcc.AcceptChanges()

            ' Calls DeleteImportEintraege on the object's Anlage for this object after its
            ' parameters have changed.
            _Leistungsschalter.Netz.Anlage.DeleteImportEintraege(_Leistungsschalter)

            DialogResult = True
            Me.Close()
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Like every ValueChanged handler below, this one skips the update while loading or when no
    ''' object is set. Otherwise it refreshes the labels and redraws.
    ''' </summary>
    Private Sub I_Bemessung_NumUpDown_ValueChanged(ByVal newValue As Double) Handles I_Bemessung_NumUpDown.ValueChanged
        If Not _Leistungsschalter Is Nothing And Not InitValue Then
            Refresh()
            ZeichneKennlinie()
        End If
    End Sub

    Private Sub I_relativ_NumUpDown_ValueChanged(ByVal newValue As Double) Handles I_relativ_NumUpDown.ValueChanged
        If Not _Leistungsschalter Is Nothing And Not InitValue Then
            Refresh()
            ZeichneKennlinie()
        End If
    End Sub

    Private Sub UMZ_Ix_NumUpDown_ValueChanged(ByVal newValue As Double) Handles UMZ_Ix_NumUpDown.ValueChanged
        If Not _Leistungsschalter Is Nothing And Not InitValue Then
            Refresh()
            ZeichneKennlinie()
        End If
    End Sub

    Private Sub UMZ_tx_s_NumUpDown_ValueChanged(ByVal newValue As Double) Handles UMZ_tx_s_NumUpDown.ValueChanged
        If Not _Leistungsschalter Is Nothing And Not InitValue Then
            Refresh()
            ZeichneKennlinie()
        End If
    End Sub

    Private Sub UMZ_Ixx_NumUpDown_ValueChanged(ByVal newValue As Double) Handles UMZ_Ixx_NumUpDown.ValueChanged
        If Not _Leistungsschalter Is Nothing And Not InitValue Then
            Refresh()
            ZeichneKennlinie()
        End If
    End Sub

    Private Sub UMZ_txx_ms_NumUpDown_ValueChanged(ByVal newValue As Double) Handles UMZ_txx_ms_NumUpDown.ValueChanged
        If Not _Leistungsschalter Is Nothing And Not InitValue Then
            Refresh()
            ZeichneKennlinie()
        End If
    End Sub

    Private Sub AMZ_k_NumUpDown_ValueChanged(ByVal newValue As Double) Handles AMZ_k_NumUpDown.ValueChanged
        If Not _Leistungsschalter Is Nothing And Not InitValue Then
            Refresh()
            ZeichneKennlinie()
        End If
    End Sub

    Private Sub AMZ_Alpha_NumUpDown_ValueChanged(ByVal newValue As Double) Handles AMZ_Alpha_NumUpDown.ValueChanged
        If Not _Leistungsschalter Is Nothing And Not InitValue Then
            Refresh()
            ZeichneKennlinie()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes and redraws directly, because this check box has no Checked or Unchecked handlers.
    ''' </summary>
    Private Sub cbUnabMaxStrom_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cbUnabMaxStrom.Click
        Refresh()
        ZeichneKennlinie()
    End Sub

    ''' <summary>
    ''' Only refreshes the enabled states here, because the redraw for this check box comes from its
    ''' Checked and Unchecked handlers.
    ''' </summary>
    Private Sub cbAbMaxStrom_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cbAbMaxStrom.Click
        Refresh()
    End Sub

    ''' <summary>
    ''' This also fires when SchutzTyp sets IsChecked in code, including during Update.
    ''' </summary>
    Private Sub cbAbMaxStrom_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cbAbMaxStrom.Checked
        ZeichneKennlinie()
    End Sub

    Private Sub cbAbMaxStrom_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cbAbMaxStrom.Unchecked
        ZeichneKennlinie()
    End Sub


#End Region

End Class
