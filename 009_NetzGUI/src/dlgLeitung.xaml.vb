' Edits one cable line of a network in a WPF dialog: cable type, cross-section, laying method,
' grouping, circuit and parallel counts, phase and PE connection, and length. It also shows the
' computed current-carrying capacity and the line's resistance and reactance. Setting Netz and
' then Leitung copies the line's parameters into a BerechnungsDaten object (_bd). Every selection
' handler updates _bd and then calls Compute, which refills the dependent combos, recalculates the
' capacity and refreshes the display while the combo handlers are detached. Loaded opens the cable
' database and fills all controls, Unloaded closes it, and Accept writes _bd, the length and the
' impedances back to the line.
Imports Netzeditor
Imports Kabel
Imports InstromKernel
Imports SyviNor
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Public Class dlgLeitung

#Region "--- local vars ---"

    ''' <summary>
    ''' Working copy of the line's parameters. Update builds it, every handler changes it, and only
    ''' Accept writes it back, so Cancel leaves the line's own parameters as they were.
    ''' </summary>
    Private _bd As Strombelastbarkeit.Daten.BerechnungsDaten           'benötigt für Leitungsdaten

    ''' <summary>
    ''' Line being edited. Assigning it through Leitung rebuilds _bd.
    ''' </summary>
    Private _ltg As clsLeitung
    Private _Netz As clsNetz

    Private _bauarten As IList(Of LeitungsBauart)
    ''' <summary>
    ''' Cross-sections of the current cable type as returned by KabelDB; also the ItemsSource of
    ''' QuerschnittListView.
    ''' </summary>
    Private _querschnitte As IList(Of clsKabelDB.stcQuerschnitt)

    ''' <summary>
    ''' Opened in Loaded and closed in Unloaded. The fill methods that query it only work once the
    ''' dialog has loaded.
    ''' </summary>
    Private KabelDB As clsKabelDB

#End Region

#Region "--- Konstrukt KabelVDE ---"

    ''' <summary>
    ''' Assigning a line immediately rebuilds _bd via Update. That reads Netz.Anlage, so Netz must
    ''' be set first, and assigning Nothing throws ArgumentNullException.
    ''' </summary>
    Public Property Leitung As clsLeitung
        Get
            Return _ltg
        End Get
        Set(value As clsLeitung)
            _ltg = value
            Update()
        End Set
    End Property

    ''' <summary>
    ''' Read in GetBerechnungsdaten and Loaded for Anlage.VDE_298, which is passed to the
    ''' calculation data and to the laying-method list.
    ''' </summary>
    Public Property Netz As clsNetz
        Get
            Return _Netz
        End Get
        Set(ByVal value As clsNetz)
            _Netz = value
        End Set
    End Property

    ''' <summary>
    ''' Resistance of a single conductor over the whole length: Rstrich / 1000 times the length,
    ''' e.g. Rstrich 0.387 and length 100 give 0.0387. Without a selected cross-section it returns
    ''' 0. It is not divided by the parallel count.
    ''' </summary>
    Private ReadOnly Property LeitungR_eine_Leitung As Double
        Get
            Return If(QuerschnittListView.SelectedItem Is Nothing, 0R, DirectCast(QuerschnittListView.SelectedItem, clsKabelDB.stcQuerschnitt).Rstrich / 1000R * LaengePhyNumUpDown.Value)
        End Get
    End Property
    ''' <summary>
    ''' Reactance counterpart of LeitungR_eine_Leitung, using Xstrich in place of Rstrich.
    ''' </summary>
    Private ReadOnly Property LeitungX_eine_Leitung As Double
        Get
            Return If(QuerschnittListView.SelectedItem Is Nothing, 0R, DirectCast(QuerschnittListView.SelectedItem, clsKabelDB.stcQuerschnitt).Xstrich / 1000R * LaengePhyNumUpDown.Value)
        End Get
    End Property
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region '--- Konstrukt KabelVDE ---

#Region "--- bd auffüllen ---"
    ''' <summary>
    ''' Builds _bd from the line and fills gaps. An empty reference laying method becomes "B2", and
    ''' an empty cable type takes the shared clsLeitung.Default_BauartID, which
    ''' BauartGrid_SelectionChanged sets to the last chosen type.
    ''' </summary>
    Private Sub Update()
        If Leitung Is Nothing Then Throw New ArgumentNullException
        _bd = GetBerechnungsdaten(Leitung)
        If String.IsNullOrWhiteSpace(_ltg.Param_RefVAID) Then _bd.RefVAID = "B2"
        If String.IsNullOrWhiteSpace(_ltg.Param_BauartID) Then _bd.LeitungsbauartID = clsLeitung.Default_BauartID
    End Sub

    ''' <summary>
    ''' Attaches the handlers of the combos, length field and type grid that feed _bd. They are
    ''' first attached at the end of the first Compute, so selections made earlier in Loaded only
    ''' display _bd's values. QuerschnittListView's handler is managed by fillQuerschnittListe
    ''' instead.
    ''' </summary>
    Private Sub BindEventHandler()

        Try
            AddHandler AnordnungComboBox.SelectionChanged, AddressOf AnordnungComboBox_SelectionChanged
            AddHandler LaengePhyNumUpDown.ValueChanged, AddressOf LaengePhyNumUpDown_ValueChanged
            AddHandler VerlegeartComboBox.SelectionChanged, AddressOf VerlegeartComboBox_SelectionChanged
            AddHandler UmgTempCombo.SelectionChanged, AddressOf UmgebungstemperaturComboBox_SelectionChanged
            AddHandler cbAnzahlStromkreise.SelectionChanged, AddressOf cbAnzahlStromkreise_SelectionChanged
            AddHandler BauartGrid.SelectionChanged, AddressOf BauartGrid_SelectionChanged
            AddHandler cbAnzahlParallel.SelectionChanged, AddressOf cbAnzahlParallel_SelectionChanged

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Counterpart of BindEventHandler. Compute calls it so that its own programmatic selections do
    ''' not re-enter Compute through these handlers.
    ''' </summary>
    Private Sub UnbindEventHandler()

        Try
            RemoveHandler AnordnungComboBox.SelectionChanged, AddressOf AnordnungComboBox_SelectionChanged
            RemoveHandler LaengePhyNumUpDown.ValueChanged, AddressOf LaengePhyNumUpDown_ValueChanged
            RemoveHandler VerlegeartComboBox.SelectionChanged, AddressOf VerlegeartComboBox_SelectionChanged
            RemoveHandler UmgTempCombo.SelectionChanged, AddressOf UmgebungstemperaturComboBox_SelectionChanged
            RemoveHandler cbAnzahlStromkreise.SelectionChanged, AddressOf cbAnzahlStromkreise_SelectionChanged
            RemoveHandler BauartGrid.SelectionChanged, AddressOf BauartGrid_SelectionChanged
            RemoveHandler cbAnzahlParallel.SelectionChanged, AddressOf cbAnzahlParallel_SelectionChanged
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Central recalculation; it exits until _bd has a laying method and the dialog is loaded. It
    ''' corrects the circuit count and refills the grouping, circuit and parallel combos from _bd,
    ''' each writing its final selection back. It then computes the capacity and updates the result,
    ''' impedances and enable states.
    ''' </summary>
    Private Sub Compute()
        If _bd Is Nothing OrElse _bd.RefVA Is Nothing OrElse Not IsLoaded Then Exit Sub

        UnbindEventHandler()
        ' Parallel conductors may not exceed circuits. With 4 parallel and 2 circuits, circuits
        ' are raised to 4 before the combos are refilled, so fillStromkreiseCombo tries to select
        ' 4.
        If _bd.AnzahlParalelleLeiter > _bd.AnzahlStromkreise Then
            Anwendung.Hinweis("Die Anzahl der Stromkreise war zu niedrig und wurde automatisch erhöht.", "", MessageBoxButton.OK, Nothing)
            cbAnzahlStromkreise.SelectedValue = _bd.AnzahlParalelleLeiter
            _bd.AnzahlStromkreise = _bd.AnzahlParalelleLeiter
        End If

        ' Order matters: the circuit list depends on the selected grouping, and the parallel list
        ' reuses the circuit list.
        fillAnordnungenCombo()
        fillStromkreiseCombo()
        fillAnzahlCombo()

        ' StromBerechnet always takes the result, NaN included, so the checks below can detect an
        ' invalid selection.
        Dim dStrombelastbarkeit As Double = Strombelastbarkeit.Rechner.GetStrombelastbarkeit(_bd)           'Strombelastung berechnen -> neue Rechnersub
        _bd.StromBerechnet = dStrombelastbarkeit
        ' A NaN result keeps the previous preset.
        If Not Double.IsNaN(dStrombelastbarkeit) Then _bd.StromVorgabe = dStrombelastbarkeit
        ' NaN grouping or temperature factors are reported with the standard-specific message.
        ' They are checked before the overall NaN so that this more specific text wins.
        If Double.IsNaN(_bd.Faktor_Haeuf) OrElse Double.IsNaN(_bd.Faktor_Temp) Then
            setErgebnis_Fehler(Anwendung.Translate("Gemäß VDE0298-4 nicht zulässig!"))
        ElseIf Double.IsNaN(_bd.StromBerechnet) Then
            setErgebnis_Fehler(Anwendung.Translate("Auswahl nicht zulässig!"))
        Else
            setErgebnis()
        End If
        txtLeitungsart.Text = _bd.Leitungsart.Bezeichnung            'Leiterart
        txtZulTemp.Text = _bd.IsoMaterial.LeitungstemperaturZulaessig & " °C"     'Zul. Leitertemperatur

        updateImpedanzen()

        ButtonAccept.IsEnabled = QuerschnittListView.SelectedIndex <> -1       'Wenn kein Querschnitt gewählt, kein Übernehmen möglich

        If _bd.AnzahlStromkreise <= 1 Then              'Wenn ein Kreis gewählt, Anordnung auf disabled setzen
            AnordnungComboBox.IsEnabled = False
            If AnordnungComboBox.HasItems Then AnordnungComboBox.SelectedIndex = 0          'Anordnung vorsorglich auf ersten Eintrag setzen
            ' The first grouping entry is written to _bd so that the stored AnordnungID matches
            ' what is shown in the disabled combo.
            If AnordnungComboBox.SelectedItem IsNot Nothing Then _bd.AnordnungID = DirectCast(DirectCast(AnordnungComboBox.SelectedItem, ComboBoxItem).Tag, Anordnung).ID
        Else
            AnordnungComboBox.IsEnabled = True
        End If

        ' Without a cross-section the result area is hidden even if setErgebnis just showed it;
        ' the message text stays as last set.
        If QuerschnittListView.SelectedItem Is Nothing Then
            tbNichtZulaessig.Visibility = Windows.Visibility.Visible            'RechnerErgebnis ausblenden, OverrideMsg einblenden
            mwStrombelastbarkeit.Visibility = Windows.Visibility.Collapsed
        End If
        BindEventHandler()
    End Sub

    ''' <summary>
    ''' Hides the numeric result and shows msg in its place; used for each invalid combination.
    ''' </summary>
    Sub setErgebnis_Fehler(ByVal msg As String)
        mwStrombelastbarkeit.Visibility = Windows.Visibility.Collapsed                        'RechnerErgebnis ausblenden, OverrideMsg einblenden
        tbNichtZulaessig.Visibility = Windows.Visibility.Visible
        tbNichtZulaessig.Text = msg
    End Sub

    ''' <summary>
    ''' Shows the capacity, splitting the total across parallel conductors: 3 conductors and 150 A
    ''' give "3 · 50.0 A = 150.0 A", with the decimal separator taken from the current culture.
    ''' </summary>
    Sub setErgebnis()
        tbNichtZulaessig.Visibility = Windows.Visibility.Collapsed                            '  OverrideMsg ausblenden
        mwStrombelastbarkeit.Visibility = Windows.Visibility.Visible

        If _bd.AnzahlParalelleLeiter > 1 Then                      'Aufbau des Value-Strings
            mwStrombelastbarkeit.ValueString = _bd.AnzahlParalelleLeiter.ToString & " · " & (_bd.StromBerechnet / _bd.AnzahlParalelleLeiter).ToString("F1") & " A = " & _bd.StromBerechnet.ToString("F1") & " A"
        Else
            mwStrombelastbarkeit.ValueString = _bd.StromBerechnet.ToString("F1") & " A"
        End If
    End Sub                             'Rechenergebnis wird hier zusammengesetzt und angezeigt

    ''' <summary>
    ''' Maps the line's stored parameters onto new calculation data for the network's VDE_298
    ''' setting. The ambient temperature is kept on the line as an integer and converted to Double
    ''' here. UpdateLeitung is the reverse mapping.
    ''' </summary>
    Private Function GetBerechnungsdaten(ByVal l As clsLeitung) As Strombelastbarkeit.Daten.BerechnungsDaten
        Return New Strombelastbarkeit.Daten.BerechnungsDaten(Netz.Anlage.VDE_298) With {
                .AnzahlParalelleLeiter = l.Param_Anzahl,
                .AnzahlStromkreise = l.Param_AnzahlStromkreise,
                .BetriebsartID = l.Zweig.Verschaltung.BetriebsartID,
                .AnordnungID = l.Param_AnordnungID,
                .LeitungsbauartID = l.Param_BauartID,
                .Querschnitt = l.Param_Querschnitt,
                .Umgebungstemperatur = CDbl(l.Param_TempUmgID),
                .RefVAID = l.Param_RefVAID
            }
    End Function

    ''' <summary>
    ''' Writes _bd back to the line, including the computed capacity as Param_Strom_zul. The ambient
    ''' temperature goes back through CInt, which rounds fractional values.
    ''' </summary>
    Private Sub UpdateLeitung(ByVal l As clsLeitung, ByVal bd As Strombelastbarkeit.Daten.BerechnungsDaten)
        With bd
            l.Param_Anzahl = .AnzahlParalelleLeiter
            l.Param_AnzahlStromkreise = .AnzahlStromkreise
            l.Param_AnordnungID = .AnordnungID
            l.Param_BauartID = .LeitungsbauartID
            l.Param_Querschnitt = .Querschnitt
            l.Param_Strom_zul = .StromBerechnet
            l.Param_TempUmgID = CInt(.Umgebungstemperatur)
            l.Param_RefVAID = .RefVAID
        End With
    End Sub

#End Region

#Region "--- Hilfsfunktionen ---"

    ''' <summary>
    ''' Reloads the cable types matching the three filter combos and reselects the type held in _bd.
    ''' It does nothing until all three filters have a selection. An [Alle] entry has a Nothing tag,
    ''' which is passed for that criterion.
    ''' </summary>
    Private Sub fillBauardGrid()

        If cbIsolation.SelectedItem Is Nothing OrElse cbLeitungsart.SelectedItem Is Nothing OrElse cbLeitermaterial.SelectedItem Is Nothing Then Exit Sub

        Try

            ' Detached so that replacing ItemsSource and restoring the selection do not refill the
            ' cross-section list; reattached in Finally.
            RemoveHandler BauartGrid.SelectionChanged, AddressOf BauartGrid_SelectionChanged         'Eventhandler, der die Querschnittsliste neu füllt

            Dim iso As IsoMaterial = DirectCast(DirectCast(cbIsolation.SelectedItem, ComboBoxItem).Tag, IsoMaterial)
            Dim lart As Leitungsart = DirectCast(DirectCast(cbLeitungsart.SelectedItem, ComboBoxItem).Tag, Leitungsart)
            Dim mat As Leitermaterial = DirectCast(DirectCast(cbLeitermaterial.SelectedItem, ComboBoxItem).Tag, Leitermaterial)

            BauartGrid.ItemsSource = KabelReferenz.Leitungsbauarten(iso, mat, lart, Nothing)                'Kabel VDE-Datei abfragen

            BauartGrid.SelectedItem = (From o In BauartGrid.Items.Cast(Of Object)() Where DirectCast(o, LeitungsBauart).ID = _bd.Leitungsbauart.ID Select DirectCast(o, LeitungsBauart)).FirstOrDefault()

        Catch ex As Exception
            AppError.Message(ex, False)
        Finally
            AddHandler BauartGrid.SelectionChanged, AddressOf BauartGrid_SelectionChanged         'Eventhandler, der die Querschnittsliste neu füllt

            ' A selection is made with the handler attached only when _bd's type is not in the
            ' filtered list. The first type then becomes _bd's type and the cross-sections are
            ' refilled.
            If BauartGrid.SelectedItem Is Nothing AndAlso BauartGrid.Items.Count > 0 Then
                BauartGrid.SelectedIndex = 0                                        'ohne Auswahl ersten Eintrag als Leiterbauform übernehmen
            End If
            If BauartGrid.SelectedItem IsNot Nothing Then BauartGrid.ScrollIntoView(BauartGrid.SelectedItem)

        End Try
    End Sub

    ''' <summary>
    ''' Loads the cross-sections of _bd's cable type and reselects _bd.Querschnitt. The comparison
    ''' uses a tolerance of 0.00001 because the values are Doubles.
    ''' </summary>
    Private Sub fillQuerschnittListe()
        If _bd Is Nothing OrElse String.IsNullOrWhiteSpace(_bd.LeitungsbauartID) Then Exit Sub                'nichts tun
        Try
            ' Detached so that restoring the current cross-section does not trigger Compute; only
            ' a fallback selection in Finally does.
            RemoveHandler QuerschnittListView.SelectionChanged, AddressOf QuerschnittListView_SelectionChanged
            _querschnitte = KabelDB.GetQuerschnittParameter(_bd.LeitungsbauartID)                                       'Querschnittsliste mit gegebener BauartID
            QuerschnittListView.ItemsSource = _querschnitte                                                          'Querschnittsliste auffüllen und übergeben
            QuerschnittListView.SelectedItem = (From o In QuerschnittListView.Items.Cast(Of Object)() Where SyviNor.clsMathe.DoubleEqual(DirectCast(o, clsKabelDB.stcQuerschnitt).Querschnitt, _bd.Querschnitt, 0.00001) Select DirectCast(o, clsKabelDB.stcQuerschnitt)).FirstOrDefault()

        Catch ex As Exception
            AppError.Message(ex, False)
        Finally
            AddHandler QuerschnittListView.SelectionChanged, AddressOf QuerschnittListView_SelectionChanged

            ' For example, after a type change that does not offer the previous cross-section, the
            ' first entry is chosen. Its handler then sets _bd.Querschnitt and runs Compute.
            If QuerschnittListView.SelectedItem Is Nothing AndAlso QuerschnittListView.HasItems Then
                QuerschnittListView.SelectedIndex = 0                                                         'ggfs. ersten Querschnitt wählen, wenn Leiterbauart sich geändert hat
            End If
            If QuerschnittListView.SelectedItem IsNot Nothing Then QuerschnittListView.ScrollIntoView(QuerschnittListView.SelectedItem)
        End Try
    End Sub


    ''' <summary>
    ''' Fills the three filter combos with an [Alle] entry plus the reference data. Each
    ''' SelectedIndex assignment raises the Handles-wired filter handlers. On first fill, the
    ''' earlier ones exit in fillBauardGrid because a later filter still has no selection.
    ''' </summary>
    Private Sub fillFilterCombos()
        '   Befüllt den Filter der physikalischen Leitereigenschaften

        cbIsolation.Items.Clear()
        cbIsolation.Items.Add(New ComboBoxItem With {.Content = "[Alle]", .Tag = Nothing})
        For Each isoMat As IsoMaterial In KabelReferenz.IsoMaterialien
            cbIsolation.Items.Add(New ComboBoxItem With {.Content = isoMat.Bezeichnung & ": " & isoMat.Erlaeuterung, .Tag = isoMat})
        Next

        cbLeitungsart.Items.Clear()
        cbLeitungsart.Items.Add(New ComboBoxItem With {.Content = "[Alle]", .Tag = Nothing})
        For Each leitart As Leitungsart In KabelReferenz.Leitungsarten
            cbLeitungsart.Items.Add(New ComboBoxItem With {.Content = leitart.Bezeichnung, .Tag = leitart, .ToolTip = leitart.Erlaeuterung})
        Next

        cbLeitermaterial.Items.Clear()
        cbLeitermaterial.Items.Add(New ComboBoxItem With {.Content = "[Alle]", .Tag = Nothing})
        For Each material As Leitermaterial In KabelReferenz.Leitermaterialien
            cbLeitermaterial.Items.Add(New ComboBoxItem With {.Content = material.Bezeichnung, .Tag = material})
        Next

        cbIsolation.SelectedIndex = 0
        cbLeitungsart.SelectedIndex = 0
        cbLeitermaterial.SelectedIndex = 0

    End Sub                       'Kabelmerkmale-Filter komplett auffüllen

    ''' <summary>
    ''' Rebuilds the grouping list for the current reference laying method and keeps _bd.AnordnungID
    ''' if it is still offered. Otherwise, or when the ID is -1, it takes the first entry, and the
    ''' final choice is written back to _bd.
    ''' </summary>
    Private Sub fillAnordnungenCombo()

        AnordnungComboBox.Items.Clear()                                           'cbAnordnung befüllen
        Dim HaeufungenListe As List(Of Anordnung) = KabelDB.GetAnordnungen(_bd.RefVAID)
        For Each h As Anordnung In HaeufungenListe
            Dim k_str As String = h.Erlaeuterung
            ' Only the text before the first literal backslash-n sequence is shown and used in the
            ' tooltip; the Anordnung object itself stays in Tag.
            If k_str.Contains("\n") Then k_str = k_str.Substring(0, k_str.IndexOf("\n")).Trim   'alles ab "\n" streichen
            AnordnungComboBox.Items.Add(New ComboBoxItem With {.Content = k_str, .Tag = h, .ToolTip = h.ID.ToString & ":" & k_str})
        Next
        If _bd.AnordnungID <> -1 Then
            AnordnungComboBox.SelectedItem = (From o As ComboBoxItem In AnordnungComboBox.Items Where DirectCast(o.Tag, Anordnung).ID = _bd.AnordnungID Select o).FirstOrDefault()
            If AnordnungComboBox.SelectedItem Is Nothing AndAlso AnordnungComboBox.Items.Count > 0 Then AnordnungComboBox.SelectedIndex = 0
        Else
            If AnordnungComboBox.Items.Count > 0 Then AnordnungComboBox.SelectedIndex = 0          'ansonsten ersten Eintrag wählen

        End If
        If AnordnungComboBox.SelectedItem IsNot Nothing Then _bd.AnordnungID = DirectCast(DirectCast(AnordnungComboBox.SelectedItem, ComboBoxItem).Tag, Anordnung).ID

    End Sub

    ''' <summary>
    ''' Loads the allowed circuit counts for the selected grouping. A stored count that is not
    ''' offered falls back to the last entry, and -1 falls back to the first; the final choice is
    ''' written to _bd. Without a grouping the combo is emptied and disabled, which in turn disables
    ''' the parallel combo.
    ''' </summary>
    Private Sub fillStromkreiseCombo()

        If AnordnungComboBox.SelectedItem Is Nothing Then
            cbAnzahlStromkreise.ItemsSource = Nothing
            cbAnzahlStromkreise.IsEnabled = False
            Exit Sub
        End If

        Dim kId As Integer = DirectCast(DirectCast(AnordnungComboBox.SelectedItem, ComboBoxItem).Tag, Anordnung).ID
        cbAnzahlStromkreise.ItemsSource = KabelDB.GetAnzahlStromkreise(kId)                     'Anzahl der Stromkreise abfragen
        cbAnzahlStromkreise.IsEnabled = True

        If _bd.AnzahlStromkreise <> -1 Then
            cbAnzahlStromkreise.SelectedValue = _bd.AnzahlStromkreise
            If cbAnzahlStromkreise.SelectedItem Is Nothing AndAlso cbAnzahlStromkreise.Items.Count > 0 Then cbAnzahlStromkreise.SelectedIndex = cbAnzahlStromkreise.Items.Count - 1
        Else
            If cbAnzahlStromkreise.Items.Count > 0 Then cbAnzahlStromkreise.SelectedIndex = 0
        End If
        If cbAnzahlStromkreise.SelectedItem IsNot Nothing Then
            _bd.AnzahlStromkreise = CInt(cbAnzahlStromkreise.SelectedValue)
        End If

    End Sub

    ''' <summary>
    ''' Offers the same counts as the circuit combo for parallel conductors and applies the same
    ''' fallback rules, writing the result to AnzahlParalelleLeiter.
    ''' </summary>
    Private Sub fillAnzahlCombo()

        If cbAnzahlStromkreise.ItemsSource Is Nothing Then

            cbAnzahlParallel.ItemsSource = Nothing
            cbAnzahlParallel.IsEnabled = False
        Else
            cbAnzahlParallel.ItemsSource = cbAnzahlStromkreise.ItemsSource
            cbAnzahlParallel.IsEnabled = True
            If _bd.AnzahlParalelleLeiter <> -1 Then
                cbAnzahlParallel.SelectedValue = _bd.AnzahlParalelleLeiter
                If cbAnzahlParallel.SelectedItem Is Nothing AndAlso cbAnzahlParallel.Items.Count > 0 Then cbAnzahlParallel.SelectedIndex = cbAnzahlParallel.Items.Count - 1
            Else
                If cbAnzahlParallel.Items.Count > 0 Then cbAnzahlParallel.SelectedIndex = 0
            End If
            If cbAnzahlParallel.SelectedItem IsNot Nothing Then _bd.AnzahlParalelleLeiter = CInt(cbAnzahlParallel.SelectedValue)
        End If

    End Sub


    ''' <summary>
    ''' Shows R and X at the current length divided by the parallel count, e.g. 0.0387 Ω with 2
    ''' conductors shows 0.019 Ω. Accept stores the undivided values.
    ''' </summary>
    Private Sub updateImpedanzen()
        If QuerschnittListView.SelectedItem Is Nothing Then
            mwImpedanzRE.ValueString = "----"
            mwImpedanzIM.ValueString = "----"
        Else
            Dim ReEineLtg As Double = LeitungR_eine_Leitung / _bd.AnzahlParalelleLeiter
            Dim XmEineLtg As Double = LeitungX_eine_Leitung / _bd.AnzahlParalelleLeiter
            mwImpedanzRE.ValueString = ReEineLtg.ToString("F3") & " Ω"
            mwImpedanzIM.ValueString = XmEineLtg.ToString("F3") & " Ω"
        End If
    End Sub

    ''' <summary>
    ''' Copies the phase checkboxes and the PE option into the branch's connection. It returns True
    ''' only if something changed and was applied, and False when nothing changed or an error was
    ''' reported. With neither NPE nor PE checked, PEN is assumed.
    ''' </summary>
    Private Function UpdateVerschaltung() As Boolean
        Try
            Dim pen As clsVerschaltung.enmPEN
            If RadioButtonNPE.IsChecked Then
                pen = clsVerschaltung.enmPEN.N_PE
            ElseIf RadioButtonPE.IsChecked Then
                pen = clsVerschaltung.enmPEN.PE
            Else
                pen = clsVerschaltung.enmPEN.PEN
            End If

            With Leitung.Zweig.Verschaltung
                If .L1 = CheckBoxL1.IsChecked AndAlso .L2 = CheckBoxL2.IsChecked AndAlso .L3 = CheckBoxL3.IsChecked AndAlso pen = .Param_PEN Then
                    'Verschaltung unverändert
                    Return False
                End If

                .SetLeiter(CheckBoxL1.IsChecked, CheckBoxL2.IsChecked, CheckBoxL3.IsChecked)
                .Param_PEN = pen
            End With
            Return True
        Catch ex As Exception
            AppError.Message(ex, False)
            Return False
        End Try
    End Function

#End Region '--- Hilfsfunktionen ---

#Region "--- Auslöser der Form ---"

    ''' <summary>
    ''' Expects Netz and Leitung, and therefore _bd, to be set before the dialog is shown. Any
    ''' exception is reported and ends initialisation at that point.
    ''' </summary>
    Private Sub dlgLeitung_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            Me.Title = clsETNetz.ClassIDName(clsDef.enmClassID.Leitung)
            ButtonAccept.Content = Anwendung.Translate("Übernehmen")
            ButtonCancel.Content = Anwendung.Translate("Abbrechen")
            SpezifikationGroupBox.Header = Anwendung.Translate("Spezifikationen")
            BauartGroupBox.Header = Anwendung.Translate("Bauart")
            ImpedanzGroupbox.Header = Anwendung.Translate("Impedanzwerte bei 20°C")
            lblLaenge.Text = Anwendung.Translate("Länge")
            QuerschnittGroupBox.Header = Anwendung.Translate("Querschnitt")
            lblBetriebsart.Text = Anwendung.Translate("Betriebsart")
            lblLeitungsart.Text = Anwendung.Translate("Leiterart")
            lblZulTemp.Text = Anwendung.Translate("zul. Leitertemperatur")

            tbStrombelastbarkeit.Text = Anwendung.Translate("Strombelastbarkeit")
            tbNichtZulaessig.Text = Anwendung.Translate("Auswahl nicht zulässig!")

            tbVerlegeart.Text = Anwendung.Translate("Referenz-Verlegeart")
            tbUmgTemp.Text = Anwendung.Translate("Umgebungstemperatur")
            lblAnzahlStromkreise.Text = Anwendung.Translate("Anzahl Stromkreise")
            GroupBoxAnschluss.Header = Anwendung.Translate("Anschluss")

            ' The translated header must contain {0}; the text before it and the text after it go
            ' on two lines.
            Dim buf As String = Anwendung.Translate("Querschnitt{0}[mm²]")
            Dim txb As New TextBlock With {.TextAlignment = TextAlignment.Center}
            txb.Inlines.Add(buf.Substring(0, buf.IndexOf("{0}")))
            txb.Inlines.Add(New LineBreak)
            txb.Inlines.Add(buf.Substring(buf.IndexOf("{0}") + 3))
            QuerschnitteColumn1.Header = txb

            ' The database stays open for the dialog's lifetime and is closed in Unloaded.
            KabelDB = New clsKabelDB(Anwendung.KabelDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, Anwendung.Land_KabelDB, True)
            UmgTempCombo.ItemsSource = KabelDB.GetUmgebungstemperaturen

            ' These selections run before BindEventHandler, so they only display _bd's values
            ' without feeding back into it.
            UmgTempCombo.SelectedValue = _bd.Umgebungstemperatur.ToString()
            LaengePhyNumUpDown.Value = _ltg.Param_Laenge
            VerlegeartComboBox.ItemsSource = KabelReferenz.RefVerlegearten(Netz.Anlage.VDE_298)
            VerlegeartComboBox.SelectedItem = (From o In VerlegeartComboBox.Items.Cast(Of Object)() Where DirectCast(o, RefVerlegeart).ID = _bd.RefVAID Select DirectCast(o, RefVerlegeart)).FirstOrDefault()
            txtBetriebsart.Text = Leitung.Zweig.Verschaltung.Betriebsart

            ' Filters first, then the type grid, then the cross-sections: each step reads the
            ' selection produced by the one before.
            fillFilterCombos()

            fillBauardGrid()

            fillQuerschnittListe()

            If BauartGrid.SelectedItem IsNot Nothing Then BauartGrid.ScrollIntoView(BauartGrid.SelectedItem)

            With Leitung.Zweig.Verschaltung
                CheckBoxL1.IsChecked = .L1
                CheckBoxL2.IsChecked = .L2
                CheckBoxL3.IsChecked = .L3

                RadioButtonPE.IsChecked = .Param_PEN = clsVerschaltung.enmPEN.PE
                RadioButtonPEN.IsChecked = .Param_PEN = clsVerschaltung.enmPEN.PEN
                RadioButtonNPE.IsChecked = .Param_PEN = clsVerschaltung.enmPEN.N_PE
            End With

            With WPFControls.Extensions.GetScreen(Me)   'bei kleineren Bildschirmen Bauarten-Liste verkleinern
                If .Height <= 800 Then BauartGrid.Height = 175
            End With

            ' The first Compute also attaches the combo handlers for the rest of the dialog's
            ' life.
            Compute()

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub         '   Initialisierung durch Aufruf

    Private Sub dlgLeitung_Unloaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Unloaded
        If KabelDB Is Nothing = False Then KabelDB.Close()
    End Sub

    ''' <summary>
    ''' Recomputes so that _bd reflects the current controls, then writes _bd, the length and the
    ''' single-conductor R and X to the line.
    ''' </summary>
    Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        If _ltg Is Nothing = False And IsLoaded Then
            Compute()
            UpdateLeitung(_ltg, _bd)
            _ltg.Param_Laenge = LaengePhyNumUpDown.Value
            _ltg.Param_R_eine_Leitung = LeitungR_eine_Leitung
            _ltg.Param_X_eine_Leitung = LeitungX_eine_Leitung
            ' Only a changed connection leads to the question, and only when
            ' VerschaltungAenderungen reports affected elements.
            If UpdateVerschaltung() Then
                If Leitung.Zweig.VerschaltungAenderungen() > 0 AndAlso Anwendung.Rueckfrage(Anwendung.Translate("Sollen die Änderungen der Verschaltung für die nachfolgenden Elemente übernommen werden?"), "", MessageBoxButton.YesNo, Nothing) = MessageBoxResult.Yes Then
                    Leitung.Zweig.VerschaltungUebernehmen()
                End If
            End If

            'Lösche zugehörige Importeinträge
            _ltg.Netz.Anlage.DeleteImportEintraege(_ltg)
        End If
        ' The dialog reports True even when no line was set.
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

#End Region

#Region "--- Auslöser Kabelbauart ---"

    ''' <summary>
    ''' This handler is not detached by Compute. fillQuerschnittListe detaches and reattaches it
    ''' around its own selection changes.
    ''' </summary>
    Private Sub QuerschnittListView_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If QuerschnittListView.SelectedItem Is Nothing = False Then         'Bei erfolgreichem neuen Querschnitt - Auswahl in der Liste
            _bd.Querschnitt = DirectCast(QuerschnittListView.SelectedItem, clsKabelDB.stcQuerschnitt).Querschnitt
            Compute()
        End If
    End Sub

    ''' <summary>
    ''' Length only affects the impedance display, so no Compute is needed.
    ''' </summary>
    Private Sub LaengePhyNumUpDown_ValueChanged(ByVal newValue As Double)
        updateImpedanzen()
    End Sub

#End Region

#Region "--- Auslöser Kabelmerkmale ---"

    ''' <summary>
    ''' Sets the six column headers; all are translated except the voltage column.
    ''' </summary>
    Private Sub BauartGrid_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        BauartGrid.Columns(0).Header = Anwendung.Translate("Typkennzeichen")
        BauartGrid.Columns(1).Header = "U [V]"
        BauartGrid.Columns(2).Header = Anwendung.Translate("Erläuterung")
        BauartGrid.Columns(3).Header = Anwendung.Translate("Isolation")
        BauartGrid.Columns(4).Header = Anwendung.Translate("Leitungsart")
        BauartGrid.Columns(5).Header = Anwendung.Translate("Leitermaterial")

    End Sub
    ''' <summary>
    ''' Stores the chosen type in _bd and in the shared default for lines without a type, then
    ''' reloads the cross-sections. A fallback selection there can trigger Compute.
    ''' </summary>
    Private Sub BauartGrid_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If BauartGrid.SelectedItem Is Nothing = False Then         'in Controllerdatei Leitungsbauart setzen
            _bd.Leitungsbauart = DirectCast(BauartGrid.SelectedItem, LeitungsBauart)
            clsLeitung.Default_BauartID = _bd.Leitungsbauart.ID
            fillQuerschnittListe()
        End If

    End Sub                 'Propertychange-Trigger

    Private Sub cbIsolation_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbIsolation.SelectionChanged
        fillBauardGrid()
    End Sub

    Private Sub cbLeitungsart_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbLeitungsart.SelectionChanged
        fillBauardGrid()
    End Sub

    Private Sub cbLeitermaterial_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles _
        cbLeitermaterial.SelectionChanged

        fillBauardGrid()
    End Sub

    ''' <summary>
    ''' Shows details for the reference laying method currently held in _bd.
    ''' </summary>
    Private Sub VerlegeartenInfoButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles VerlegeartenInfoButton.Click
        Dim w As New Strombelastbarkeit.Controls.RefVAInfoDialog(_bd.RefVA, _bd.VDE_298)
        w.Owner = Me
        w.ShowDialog()
    End Sub
    Private Sub HaeufungInfoButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles HaeufungInfoButton.Click
        Dim w As New Strombelastbarkeit.Controls.AnordnungInfoDialog
        w.Owner = Me
        w.ShowDialog()
    End Sub

    ''' <summary>
    ''' Changing the laying method can change its reference temperature. If that differs from the
    ''' selected ambient temperature, selecting it in the temperature combo lets that combo's
    ''' handler run Compute; otherwise Compute is called directly. E.g. ambient 25 with a method
    ''' referenced to 30 switches the combo to 30.
    ''' </summary>
    Private Sub VerlegeartComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If VerlegeartComboBox.SelectedItem Is Nothing Then Exit Sub
        _bd.RefVA = DirectCast(VerlegeartComboBox.SelectedItem, RefVerlegeart)               'Default Verlegeart
        Dim BezugsTemp As Double = _bd.RefVA.Bezugstemperatur
        If UmgTempCombo.SelectedValue Is Nothing OrElse BezugsTemp <> Double.Parse(UmgTempCombo.SelectedValue) Then                       'bei abweichender Bezugstemperatur diese als Umgebungstemperatur übernehmen
            UmgTempCombo.SelectedValue = BezugsTemp.ToString
        Else
            Compute()
        End If
    End Sub

    Private Sub AnordnungComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If AnordnungComboBox.SelectedItem Is Nothing = False Then
            _bd.AnordnungID = DirectCast(DirectCast(AnordnungComboBox.SelectedItem, ComboBoxItem).Tag, Anordnung).ID
            Compute()

        End If
    End Sub             'Propertychange-Trigger

    ''' <summary>
    ''' Parses the selected entry as the new ambient temperature and recalculates.
    ''' </summary>
    Private Sub UmgebungstemperaturComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If UmgTempCombo.SelectedItem Is Nothing = False Then
            _bd.Umgebungstemperatur = Double.Parse(UmgTempCombo.SelectedItem)
            Compute()
        End If

    End Sub

    ''' <summary>
    ''' A new circuit count can change the allowed parallel counts, which Compute refills.
    ''' </summary>
    Private Sub cbAnzahlStromkreise_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If cbAnzahlStromkreise.SelectedItem IsNot Nothing Then
            _bd.AnzahlStromkreise = CInt(cbAnzahlStromkreise.SelectedValue)
            Compute()
        End If
    End Sub   'Kriteriumswechsel der Kabelbauart

    ''' <summary>
    ''' The parallel count also divides the displayed impedances and the per-conductor current in
    ''' setErgebnis.
    ''' </summary>
    Private Sub cbAnzahlParallel_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If cbAnzahlParallel.SelectedItem Is Nothing = False Then
            _bd.AnzahlParalelleLeiter = CInt(cbAnzahlParallel.SelectedValue)
            Compute()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The number of checked phases determines the operating mode ID, which feeds both the label
    ''' and the calculation.
    ''' </summary>
    Private Sub CheckBoxL_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckBoxL1.Click, CheckBoxL2.Click, CheckBoxL3.Click
        Dim nBetriebsart As Integer = clsVerschaltung.GetBetriebsartID(clsVerschaltung.AnzahlLeiter(CheckBoxL1.IsChecked, CheckBoxL2.IsChecked, CheckBoxL3.IsChecked))
        txtBetriebsart.Text = Kabel.Betriebsart.Bezeichnung(nBetriebsart)                               'Kabelbetriebsart updaten
        _bd.BetriebsartID = nBetriebsart
        Compute()
    End Sub

End Class
