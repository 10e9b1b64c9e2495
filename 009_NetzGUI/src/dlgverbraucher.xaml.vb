' A WPF dialog for choosing a consumer type from a consumer database and editing the properties
' that type allows on a Netzeditor consumer object. Setting Netz opens the database. Setting
' Verbraucher records the consumer's stored type ID. Window_Loaded translates the texts, sets the
' phase and protective-conductor options from the consumer's Verschaltung, then calls Update.
' Update rebuilds the list of types that fit the current connection and shows each property row
' the database enables for the chosen ID. Connection changes only raise AnschlussGaendert;
' PruefeVerschaltung acts on that flag later, on focus or on accept, and AcceptChanges writes the
' visible values back.
Imports SyviNor
Imports InstromKernel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class dlgVerbraucher
    ''' <summary>
    ''' Edge length in pixels of the square bitmap rendered for each list entry at 96 DPI.
    ''' </summary>
    Private Const BITMAPDIMENSION = 75

    ''' <summary>
    ''' Consumer being edited. When it is Nothing, Update shows no property rows and hides vcc, and
    ''' Accept closes without writing anything.
    ''' </summary>
    Private _verbraucher As Netzeditor.clsVerbraucher
    ''' <summary>
    ''' Filled by VerbraucherListeZuVerschaltung with the types that match the current connection
    ''' and network system, and reused on every Update.
    ''' </summary>
    Private _verbraucherList As New List(Of Verbraucher.clsVerbraucherDB.stcVerbraucher)
    ''' <summary>
    ''' Rebuilt on each Update, sorted by name, and exposed through VerbraucherCollection.
    ''' </summary>
    Private _verbraucherCollection As New ObservableCollection(Of VerbraucherTyp)
    ''' <summary>
    ''' Opened in the Netz setter and closed in dlgVerbraucher_Closed; Update does nothing while it
    ''' is Nothing.
    ''' </summary>
    Private _verbraucherDB As Verbraucher.clsVerbraucherDB
    Private _netz As Netzeditor.clsNetz
    ''' <summary>
    ''' Type ID currently chosen in the dialog. After a new pick it can differ from the consumer's
    ''' stored Param_VerbraucherID until AcceptChanges stores it; zero or less means no type is
    ''' chosen.
    ''' </summary>
    Private _verbraucherID As Integer
    ''' <summary>
    ''' Index of _verbraucherID in the collection, or -1 when the filtered list does not contain it.
    ''' </summary>
    Private _selectedVerbraucher As Integer = -1

    Public Property Verbraucher As Netzeditor.clsVerbraucher
        Get
            Return _verbraucher
        End Get
        Set(ByVal value As Netzeditor.clsVerbraucher)
            ' The value must not be Nothing, because its ID is read at once; it must be set before
            ' the window loads so Update can preselect that type.
            _verbraucher = value
            _verbraucherID = _verbraucher.Param_VerbraucherID
        End Set
    End Property

    Public Property Netz() As Netzeditor.clsNetz
        Set(ByVal value As Netzeditor.clsNetz)
            ' Each assignment opens a new database object from the application settings with the
            ' language code "DE"; Update stays inactive until this runs.
            _netz = value
            _verbraucherDB = New Verbraucher.clsVerbraucherDB(Anwendung.VerbraucherDatenbank, _
                                                              Anwendung.Gruppendatei, _
                                                              Anwendung.Benutzer, Anwendung.Passwort, "DE", True)
        End Set
        Get
            Return _netz
        End Get
    End Property

    Public ReadOnly Property VerbraucherCollection As ObservableCollection(Of VerbraucherTyp)
        Get
            Return _verbraucherCollection
        End Get
    End Property

    ''' <summary>
    ''' Update calls this before it changes controls from code, so that setting SelectedIndex or
    ''' check states neither re-enters Update through SelectionChanged nor marks the connection as
    ''' changed. Removing a handler that is not attached has no effect, and any exception is
    ''' ignored.
    ''' </summary>
    Private Sub DetachEventHandler()
        Try
            RemoveHandler ComboBoxVerbraucher.SelectionChanged, AddressOf ComboBoxVerbraucher_SelectionChanged

            RemoveHandler CheckBoxL1.Checked, AddressOf AnschlussOption_Checked
            RemoveHandler CheckBoxL1.Unchecked, AddressOf AnschlussOption_Checked
            RemoveHandler CheckBoxL2.Checked, AddressOf AnschlussOption_Checked
            RemoveHandler CheckBoxL2.Unchecked, AddressOf AnschlussOption_Checked
            RemoveHandler CheckBoxL3.Checked, AddressOf AnschlussOption_Checked
            RemoveHandler CheckBoxL3.Unchecked, AddressOf AnschlussOption_Checked
            RemoveHandler RadioButtonNPE.Checked, AddressOf AnschlussOption_Checked
            RemoveHandler RadioButtonPE.Checked, AddressOf AnschlussOption_Checked
            RemoveHandler RadioButtonPEN.Checked, AddressOf AnschlussOption_Checked
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of DetachEventHandler and must stay paired with it, because adding a handler
    ''' twice would run it twice per event.
    ''' </summary>
    Private Sub AttachEventHadler()
        Try
            AddHandler ComboBoxVerbraucher.SelectionChanged, AddressOf ComboBoxVerbraucher_SelectionChanged

            AddHandler CheckBoxL1.Checked, AddressOf AnschlussOption_Checked
            AddHandler CheckBoxL1.Unchecked, AddressOf AnschlussOption_Checked
            AddHandler CheckBoxL2.Checked, AddressOf AnschlussOption_Checked
            AddHandler CheckBoxL2.Unchecked, AddressOf AnschlussOption_Checked
            AddHandler CheckBoxL3.Checked, AddressOf AnschlussOption_Checked
            AddHandler CheckBoxL3.Unchecked, AddressOf AnschlussOption_Checked
            AddHandler RadioButtonNPE.Checked, AddressOf AnschlussOption_Checked
            AddHandler RadioButtonPE.Checked, AddressOf AnschlussOption_Checked
            AddHandler RadioButtonPEN.Checked, AddressOf AnschlussOption_Checked
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Everything starts collapsed. A row becomes visible only if its status is Visible or
    ''' Enabled, and AcceptChanges writes back only visible rows, so hidden values stay as stored.
    ''' </summary>
    Private Sub ResetControls()
        CheckBoxSteckdose.Visibility = Windows.Visibility.Collapsed
        CheckBoxAnlauf.Visibility = Windows.Visibility.Collapsed
        StackPanelEinAus.Visibility = Windows.Visibility.Collapsed
        StackPanelLeistung.Visibility = Windows.Visibility.Collapsed
        StackPanelBlindleistung.Visibility = Windows.Visibility.Collapsed
        StackPanelLeistungsfaktor.Visibility = Windows.Visibility.Collapsed
        StackPanelAnlaufstromverhaeltnis.Visibility = Windows.Visibility.Collapsed
        StackPanelLeistungsfaktorAnlauf.Visibility = Windows.Visibility.Collapsed
        StackPanelWirkungsgrad.Visibility = Windows.Visibility.Collapsed
        StackPanelAnforderung.Visibility = Windows.Visibility.Collapsed
        StackPanelSchutzpegel.Visibility = Windows.Visibility.Collapsed
        NumUpDownAnzahl.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Visible shows the value read-only, and Enabled also enables the control. Any other status
    ''' leaves the control as ResetControls left it and writes no value.
    ''' </summary>
    Private Sub PropertyVisible(ByVal Status As Netzeditor.clsDef.enmControlStatus, ByVal SP As StackPanel, ByVal PhyNumUpDown As WPFControls.PhyNumUpDown, ByVal Value As Double)
        Select Case Status
            Case Netzeditor.clsDef.enmControlStatus.Visible, Netzeditor.clsDef.enmControlStatus.Enabled
                SP.Visibility = Windows.Visibility.Visible
                PhyNumUpDown.Value = Value
                PhyNumUpDown.IsEnabled = Status = Netzeditor.clsDef.enmControlStatus.Enabled
        End Select
    End Sub

    ''' <summary>
    ''' CheckBox variant: the check box is its own row, so it is shown directly and no panel is
    ''' involved.
    ''' </summary>
    Private Sub PropertyVisible(ByVal Status As Netzeditor.clsDef.enmControlStatus, ByVal cb As CheckBox, ByVal Value As Boolean)
        Select Case Status
            Case Netzeditor.clsDef.enmControlStatus.Visible, Netzeditor.clsDef.enmControlStatus.Enabled
                cb.Visibility = Windows.Visibility.Visible
                cb.Visibility = Windows.Visibility.Visible
                cb.IsChecked = Value
                cb.IsEnabled = Status = Netzeditor.clsDef.enmControlStatus.Enabled
        End Select
    End Sub

    ''' <summary>
    ''' Radio pair variant: rb1_Value True checks rb1, otherwise rb2; both buttons share one enabled
    ''' state.
    ''' </summary>
    Private Sub PropertyVisible(ByVal Status As Netzeditor.clsDef.enmControlStatus, ByVal SP As StackPanel, ByVal rb1 As RadioButton, ByVal rb2 As RadioButton, ByVal rb1_Value As Boolean)
        Select Case Status
            Case Netzeditor.clsDef.enmControlStatus.Visible, Netzeditor.clsDef.enmControlStatus.Enabled
                SP.Visibility = Windows.Visibility.Visible
                rb1.IsEnabled = Status = Netzeditor.clsDef.enmControlStatus.Enabled
                rb2.IsEnabled = Status = Netzeditor.clsDef.enmControlStatus.Enabled
                If rb1_Value Then
                    rb1.IsChecked = True
                Else
                    rb2.IsChecked = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' ComboBox variant: selects the item equal to the given string.
    ''' </summary>
    Private Sub PropertyVisible(ByVal Status As Netzeditor.clsDef.enmControlStatus, ByVal SP As StackPanel, ByVal cmb As ComboBox, ByVal value As String)
        Select Case Status
            Case Netzeditor.clsDef.enmControlStatus.Visible, Netzeditor.clsDef.enmControlStatus.Enabled
                SP.Visibility = Windows.Visibility.Visible
                cmb.SelectedItem = value
                cmb.IsEnabled = Status = Netzeditor.clsDef.enmControlStatus.Enabled
        End Select
    End Sub

    ''' <summary>
    ''' Refreshes the whole dialog from _verbraucherID. It exits without changes unless the
    ''' database, the network and the loaded window all exist, so calls made by the setters before
    ''' loading do nothing. Handlers are detached for the whole refresh and attached again at the
    ''' end.
    ''' </summary>
    Private Sub Update()
        If _verbraucherDB Is Nothing Then
            Exit Sub
        End If
        If _netz Is Nothing Then
            Exit Sub
        End If
        If Not IsLoaded Then
            Exit Sub
        End If

        DetachEventHandler()
        ' Starting from all rows collapsed lets the PropertyVisible calls below show only the rows
        ' the current type enables.
        ResetControls()

        ' setVerbraucher and the status variables are filled only by VerbraucherEigenschaften; on
        ' the other paths they keep their default values.
        Dim setVerbraucher As Boolean
        Dim statKonstLeistung As Netzeditor.clsDef.enmControlStatus
        Dim statBlindleistung As Netzeditor.clsDef.enmControlStatus
        Dim statSteckdose As Netzeditor.clsDef.enmControlStatus
        Dim statCos As Netzeditor.clsDef.enmControlStatus
        Dim statAnlaufstrom As Netzeditor.clsDef.enmControlStatus
        Dim statAnlaufCos As Netzeditor.clsDef.enmControlStatus
        Dim statAnlauf As Netzeditor.clsDef.enmControlStatus
        Dim statWirkungsgrad As Netzeditor.clsDef.enmControlStatus
        Dim statAnforderung As Netzeditor.clsDef.enmControlStatus '(Nicht editierbar)
        Dim statSchutzpegel As Netzeditor.clsDef.enmControlStatus
        Dim statAN As Netzeditor.clsDef.enmControlStatus
        Dim statUess As Netzeditor.clsDef.enmControlStatus
        Dim lastVerbraucher As Netzeditor.clsVerbraucher

        If Not _verbraucher Is Nothing Then
            If _verbraucherID > 0 Then
                'Verbraucher aus Datenbank anzeigen lassen
                If _verbraucherID <> _verbraucher.Param_VerbraucherID Then
                    lastVerbraucher = _verbraucher
                    _verbraucherDB.MusterVerbraucher(_verbraucherID, lastVerbraucher.Param_PNenn, _
                                                     lastVerbraucher.Param_QNenn, _
                                                     lastVerbraucher.Param_Steckdose, _
                                                     lastVerbraucher.Param_Cos, _
                                                     lastVerbraucher.Param_AnlaufStrom, lastVerbraucher.Param_AnlaufCos, _
                                                     lastVerbraucher.Param_Anlauf, lastVerbraucher.Param_An, lastVerbraucher.Param_Anforderung, lastVerbraucher.Param_Schutzpegel, _
                                                     lastVerbraucher.Param_SymbolID, lastVerbraucher.Param_KonstLeistung, lastVerbraucher.Param_Sternpunkt, _
                                                     lastVerbraucher.Param_Last, lastVerbraucher.Param_Uess)
                    lastVerbraucher = Nothing
                End If
                ' Returns, for this type ID, whether vcc applies (setVerbraucher) and a display
                ' status for each property row.
                _verbraucherDB.VerbraucherEigenschaften(_verbraucherID, setVerbraucher, _
                                                        statKonstLeistung, statBlindleistung, statCos, statSteckdose, statAnlaufstrom, statWirkungsgrad, _
                                                        statAnlaufCos, statAnlauf, statAN, statAnforderung, statSchutzpegel)
            Else
                ' No type chosen: the consumer goes to Uebernehmen_davor and the statuses stay at
                ' their defaults.
                Netzeditor.clsVerschaltung.Uebernehmen_davor(_verbraucher)
            End If

            ' The device count is editable for any existing consumer, whatever its type.
            NumUpDownAnzahl.IsEnabled = True
            NumUpDownAnzahl.Value = _verbraucher.Param_AnzahlGeraete
            With _verbraucher
                PropertyVisible(statAN, StackPanelEinAus, RadioButtonEin, RadioButtonAus, .Param_An)
                PropertyVisible(statAnlauf, CheckBoxAnlauf, .Param_Anlauf)
                PropertyVisible(statSteckdose, CheckBoxSteckdose, .Param_Steckdose)
                PropertyVisible(statKonstLeistung, StackPanelLeistung, NumUpDownLeistung, .Param_PNenn)
                PropertyVisible(statBlindleistung, StackPanelBlindleistung, NumUpDownBlindleistung, .Param_QNenn)
                PropertyVisible(statCos, StackPanelLeistungsfaktor, NumUpDownLeistungsfaktor, .Param_Cos)
                PropertyVisible(statAnlaufstrom, StackPanelAnlaufstromverhaeltnis, NumUpDownAnlaufstromverhaeltnis, .Param_AnlaufStrom)
                PropertyVisible(statAnlaufCos, StackPanelLeistungsfaktorAnlauf, NumUpDownLeistungsfaktorAnlauf, .Param_AnlaufCos)
                PropertyVisible(statWirkungsgrad, StackPanelWirkungsgrad, NumUpDownWirkungsgrad, .Param_Wirkungsgrad)
                PropertyVisible(statSchutzpegel, StackPanelSchutzpegel, NumUpDownSchutzpegel, .Param_Schutzpegel)
                ' The requirement class is matched by string against the items added in
                ' Window_Loaded. If Anforderungsklasse matches none of them, for example when it
                ' is empty, "2" is selected instead.
                Select Case statAnforderung
                    Case Netzeditor.clsDef.enmControlStatus.Visible, Netzeditor.clsDef.enmControlStatus.Enabled
                        StackPanelAnforderung.Visibility = Windows.Visibility.Visible
                        ComboBoxAnforderung.SelectedItem = _
                            (From x In ComboBoxAnforderung.Items
                            Select CStr(x)).Where(Function(x) x = .Anforderungsklasse).Select(Function(x) x).FirstOrDefault
                        If ComboBoxAnforderung.SelectedItem Is Nothing Then
                            ComboBoxAnforderung.SelectedItem = _
                                (From x In ComboBoxAnforderung.Items
                                Select CStr(x)).Where(Function(x) x = "2").Select(Function(x) x).FirstOrDefault
                        End If
                        ComboBoxAnforderung.IsEnabled = statAnforderung = Netzeditor.clsDef.enmControlStatus.Enabled
                End Select
            End With
            vcc.VerteilerObjekt = _verbraucher
            bbc.Objekt = _verbraucher
        Else
            setVerbraucher = False
        End If
        ' AcceptChanges reads this visibility to decide whether to set PLE and the series-mounting
        ' module flag.
        If setVerbraucher Then
            vcc.Visibility = Windows.Visibility.Visible
        Else
            vcc.Visibility = Windows.Visibility.Hidden
        End If
        ' If the query fails, the collection keeps its previous entries and the selection is left
        ' as it was.
        If VerbraucherListeZuVerschaltung(_verbraucherList) Then
            _verbraucherCollection.Clear()
            For Each itm In (From x In _verbraucherList Order By x.Name Select x)
                _verbraucherCollection.Add(New VerbraucherTyp() With _
                                           {.Name = itm.Name, .VerbraucherBitmap = GenerateVerbraucherBitmap(itm.SymbolID), .VerbraucherID = itm.VerbraucherID})
            Next
            If _verbraucherCollection.Count > 0 Then
                If Not _verbraucher Is Nothing Then
                    ' Reselects the stored type by ID. If the filtered list does not contain it,
                    ' SelectedIndex becomes -1, which disables Accept below.
                    If _verbraucherID >= 1 Then
                        _selectedVerbraucher = -1
                        For i = 0 To _verbraucherCollection.Count - 1
                            If _verbraucherCollection(i).VerbraucherID = _verbraucherID Then
                                _selectedVerbraucher = i
                                Exit For
                            End If
                        Next
                        ComboBoxVerbraucher.SelectedIndex = _selectedVerbraucher
                    End If
                End If
            End If
        End If

        ' Reattached only after SelectedIndex has been set, so the programmatic selection did not
        ' trigger another Update.
        AttachEventHadler()

        If ComboBoxVerbraucher.SelectedIndex = -1 Then
            ButtonAccept.IsEnabled = False
        Else
            ButtonAccept.IsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the connection filter from the option controls and fills VList with the matching
    ''' types. Returns False after AppError.Message reports any exception.
    ''' </summary>
    Private Function VerbraucherListeZuVerschaltung(ByVal VList As List(Of Verbraucher.clsVerbraucherDB.stcVerbraucher)) As Boolean
        Dim PEN As Netzeditor.clsVerschaltung.enmPEN
        Dim Pole As Short

        VerbraucherListeZuVerschaltung = False
        Try
            ' If no radio button is checked, PEN keeps its default enum value.
            If RadioButtonNPE.IsChecked Then PEN = Netzeditor.clsVerschaltung.enmPEN.N_PE
            If RadioButtonPE.IsChecked Then PEN = Netzeditor.clsVerschaltung.enmPEN.PE
            If RadioButtonPEN.IsChecked Then PEN = Netzeditor.clsVerschaltung.enmPEN.PEN

            ' Pole accumulates one flag per checked phase; for example, L1 and L3 checked give L1
            ' + L3, and none checked gives 0. AnzahlLeiter then derives the conductor count from
            ' it.
            If CheckBoxL1.IsChecked Then Pole += Netzeditor.clsVerschaltung.LeiterFlags.L1
            If CheckBoxL2.IsChecked Then Pole += Netzeditor.clsVerschaltung.LeiterFlags.L2
            If CheckBoxL3.IsChecked Then Pole += Netzeditor.clsVerschaltung.LeiterFlags.L3

            ' The last argument is an empty string when the network is a commercial building
            ' (IstGewerbebau) and "5,48" otherwise.
            _verbraucherDB.VerbraucherListe(_netz.Param_NetzSystem, Netzeditor.clsVerschaltung.Schutzleiter(PEN), _
                                            Netzeditor.clsVerschaltung.AnzahlLeiter(Pole), _
                                            VList, IIf(Netz.IstGewerbebau, "", "5,48"))

            VerbraucherListeZuVerschaltung = True
        Catch Err As Exception
            AppError.Message(Err, False)
            VerbraucherListeZuVerschaltung = False
        End Try
    End Function

    ''' <summary>
    ''' Draws the type's consumer symbol in black, with count 0 and no text. The symbol is scaled to
    ''' 75% and rendered into a BITMAPDIMENSION square, and anything beyond its edges is clipped.
    ''' </summary>
    Private Function GenerateVerbraucherBitmap(ByVal symbolID As Short) As RenderTargetBitmap
        Dim drawingVisual As DrawingVisual
        Dim localBitmap As RenderTargetBitmap
        Dim transGroup As TransformGroup 'Needed to scale the symbol down to the right image size

        drawingVisual = Netzeditor.clsSymbole.Symbol(New Netzeditor.clsDef.stcSymbolOptionen With {.Anzahl = 0, _
                                                         .SymbolDrawColor = Windows.Media.Colors.Black, _
                                                         .Text = "", _
                                                         .ClassID = Netzeditor.clsDef.enmClassID.Verbraucher, _
                                                         .SymbolID = symbolID})

        transGroup = New TransformGroup
        transGroup.Children.Add(New ScaleTransform(0.75, 0.75))
        drawingVisual.Transform = transGroup

        localBitmap = New RenderTargetBitmap(BITMAPDIMENSION, BITMAPDIMENSION, 96, 96, _
                                             Windows.Media.PixelFormats.Pbgra32)
        localBitmap.Render(drawingVisual)
        ' Freezing makes the bitmap immutable, so WPF can share it without tracking changes.
        localBitmap.Freeze()
        Return localBitmap
    End Function

    ''' <summary>
    ''' Copies the dialog state into the consumer and returns False when no type is selected.
    ''' Property values are written only for rows that are visible, so a hidden row leaves its
    ''' stored value unchanged. The phase and protective-conductor settings are always written.
    ''' </summary>
    Private Function AcceptChanges() As Boolean
        With Verbraucher
            bbc.AcceptChanges()
            .Param_VerbraucherID = CType(ComboBoxVerbraucher.SelectedItem, VerbraucherTyp).VerbraucherID
            If ComboBoxVerbraucher.SelectedIndex = -1 Then
                Return False
            End If
            vcc.AcceptChanges()
            ' vcc is hidden when the database reports no setVerbraucher for this type; the
            ' consumer then gets PLE 1 and the series-mounting module flag.
            If vcc.Visibility <> Windows.Visibility.Visible Then
                .PLE = 1
                .SetReiheneinbaumodul(True)
            End If
            ' CShort rounds the count to a whole number of devices.
            .Param_AnzahlGeraete = CShort(NumUpDownAnzahl.Value)

            If StackPanelEinAus.Visibility = Windows.Visibility.Visible Then .Param_An = RadioButtonEin.IsChecked()
            If CheckBoxAnlauf.Visibility = Windows.Visibility.Visible Then .Param_Anlauf = CheckBoxAnlauf.IsChecked()
            If CheckBoxSteckdose.Visibility = Windows.Visibility.Visible Then .Param_Steckdose = CheckBoxSteckdose.IsChecked()
            If StackPanelLeistung.Visibility = Windows.Visibility.Visible Then .Param_PNenn = NumUpDownLeistung.Value
            If StackPanelBlindleistung.Visibility = Windows.Visibility.Visible Then .Param_QNenn = NumUpDownBlindleistung.Value
            If StackPanelLeistungsfaktor.Visibility = Windows.Visibility.Visible Then .Param_Cos = NumUpDownLeistungsfaktor.Value
            If StackPanelAnlaufstromverhaeltnis.Visibility = Windows.Visibility.Visible Then .Param_AnlaufStrom = NumUpDownAnlaufstromverhaeltnis.Value
            If StackPanelLeistungsfaktorAnlauf.Visibility = Windows.Visibility.Visible Then .Param_AnlaufCos = NumUpDownLeistungsfaktorAnlauf.Value
            If StackPanelWirkungsgrad.Visibility = Windows.Visibility.Visible Then .Param_Wirkungsgrad = NumUpDownWirkungsgrad.Value
            .Verschaltung.SetLeiter(CheckBoxL1.IsChecked(), CheckBoxL2.IsChecked(), CheckBoxL3.IsChecked())
            ' Radio buttons are checked in the order PEN, then PE; N_PE is used when neither is
            ' checked.
            .Verschaltung.Param_PEN = If(RadioButtonPEN.IsChecked(), Netzeditor.clsVerschaltung.enmPEN.PEN, If(RadioButtonPE.IsChecked(), Netzeditor.clsVerschaltung.enmPEN.PE, Netzeditor.clsVerschaltung.enmPEN.N_PE))
            If StackPanelAnforderung.Visibility = Windows.Visibility.Visible Then .Anforderungsklasse = CStr(ComboBoxAnforderung.SelectedItem)
            If StackPanelSchutzpegel.Visibility = Windows.Visibility.Visible Then .Param_Schutzpegel = NumUpDownSchutzpegel.Value
        End With
        Return True
    End Function

    ''' <summary>
    ''' Texts are translated first. The requirement items are added before Update, because Update
    ''' looks up Anforderungsklasse among them.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Title = Anwendung.Translate("Verbraucher")
        ButtonAccept.Content = Anwendung.Translate("Übernehmen")
        ButtonCancel.Content = Anwendung.Translate("Abbrechen")

        GroupBoxAnschluss.Header = Anwendung.Translate("Anschluss")

        GroupBoxVerbrauchereigenschaften.Header = Anwendung.Translate("Eigenschaften")
        LabelAnzahl.Content = Anwendung.Translate("Anzahl")
        RadioButtonEin.Content = Anwendung.Translate("Ein")
        RadioButtonAus.Content = Anwendung.Translate("Aus")

        GroupBoxVerbraucher.Header = Anwendung.Translate("Verbraucher")
        CheckBoxAnlauf.Content = Anwendung.Translate("Anlauf")
        CheckBoxSteckdose.Content = Anwendung.Translate("Anschluss an Steckdose")

        LabelLeistung.Content = Anwendung.Translate("Leistung")
        LabelLeistungsfaktor.Content = Anwendung.Translate("Leistungsfaktor") & " cos(" & ChrW(966) & ")"
        LabelAnlaufstromverhaeltnis.Content = Anwendung.Translate("Anlaufstromverhältnis")
        LabelWirkungsgrad.Content = Anwendung.Translate("Wirkungsgrad")
        LabelLeistungsfaktorAnlauf.Content = Anwendung.Translate("Leistungsfaktor Anlauf")
        LabelBlindleistung.Content = Anwendung.Translate("Blindleistung")
        LabelAnforderung.Content = Anwendung.Translate("Anforderungsklasse")
        LabelSchutzpegel.Content = Anwendung.Translate("Schutzpegel")

        ComboBoxAnforderung.Items.Clear()
        ComboBoxAnforderung.Items.Add("1")
        ComboBoxAnforderung.Items.Add("2")
        ComboBoxAnforderung.Items.Add("3")
        ComboBoxAnforderung.Items.Add("Kombi (1+2)")

        StackPanelEinAus.Visibility = Windows.Visibility.Collapsed
        CheckBoxAnlauf.Visibility = Windows.Visibility.Collapsed

        vcc.VerteilerObjekt = _verbraucher
        ' A new consumer starts with all three phases and N_PE.
        If _verbraucher Is Nothing Then
            CheckBoxL1.IsChecked = True
            CheckBoxL2.IsChecked = True
            CheckBoxL3.IsChecked = True
            RadioButtonNPE.IsChecked = True
            RadioButtonPE.IsChecked = False
            RadioButtonPEN.IsChecked = False
        Else
            ' Each box is checked when its flag bit is set in Param_Leiter.
            CheckBoxL1.IsChecked = (_verbraucher.Verschaltung.Param_Leiter And Netzeditor.clsVerschaltung.LeiterFlags.L1) > 0
            CheckBoxL2.IsChecked = (_verbraucher.Verschaltung.Param_Leiter And Netzeditor.clsVerschaltung.LeiterFlags.L2) > 0
            CheckBoxL3.IsChecked = (_verbraucher.Verschaltung.Param_Leiter And Netzeditor.clsVerschaltung.LeiterFlags.L3) > 0
            RadioButtonNPE.IsChecked = _verbraucher.Verschaltung.Param_PEN = Netzeditor.clsVerschaltung.enmPEN.N_PE
            RadioButtonPE.IsChecked = Netzeditor.clsVerschaltung.enmPEN.PE = _verbraucher.Verschaltung.Param_PEN
            RadioButtonPEN.IsChecked = Netzeditor.clsVerschaltung.enmPEN.PEN = _verbraucher.Verschaltung.Param_PEN
        End If
        ' AnschlussGaendert is set after Update, so the first focus or Accept rechecks the loaded
        ' connection against the type list.
        Update()
        AnschlussGaendert = True
        ComboBoxVerbraucher.Focus()
    End Sub

    ''' <summary>
    ''' Clearing the selection to -1 is ignored. A real pick stores the new ID, and Update then
    ''' applies that type's values and row statuses.
    ''' </summary>
    Private Sub ComboBoxVerbraucher_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If ComboBoxVerbraucher.SelectedIndex > -1 Then
            _verbraucherID = CType(ComboBoxVerbraucher.SelectedItem, VerbraucherTyp).VerbraucherID
            Update()
        End If
    End Sub

    ''' <summary>
    ''' True when the connection options changed since the last PruefeVerschaltung; set by the
    ''' option handlers and by Window_Loaded.
    ''' </summary>
    Private AnschlussGaendert As Boolean

    Private Sub AnschlussOption_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        AnschlussGaendert = True
    End Sub

    ''' <summary>
    ''' The connection check runs first; if it rejects, the dialog stays open. Changes are written,
    ''' and the consumer's import entries deleted, only when a consumer and a type both exist.
    ''' Otherwise the dialog closes with True and nothing is changed.
    ''' </summary>
    Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        If Not PruefeVerschaltung() Then
            Exit Sub
        End If
        If Not _verbraucher Is Nothing Then
            If ComboBoxVerbraucher.SelectedIndex > -1 Then
                If Not AcceptChanges() Then
                    Exit Sub
                End If
                _verbraucher.Netz.Anlage.DeleteImportEintraege(_verbraucher)
            End If
        End If

        DialogResult = True
        Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        DialogResult = False
        Close()
    End Sub

    ''' <summary>
    ''' Focusing any property control rechecks the connection, so a changed phase or conductor
    ''' option is validated as soon as the user leaves the connection group.
    ''' </summary>
    Private Sub Element_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ComboBoxVerbraucher.GotFocus, CheckBoxSteckdose.GotFocus, _
                                 NumUpDownAnzahl.GotFocus, RadioButtonEin.GotFocus, RadioButtonAus.GotFocus, CheckBoxAnlauf.GotFocus, NumUpDownLeistung.GotFocus, _
                                 NumUpDownAnlaufstromverhaeltnis.GotFocus, NumUpDownLeistungsfaktor.GotFocus, NumUpDownLeistungsfaktorAnlauf.GotFocus, NumUpDownWirkungsgrad.GotFocus, _
                                 NumUpDownBlindleistung.GotFocus, ComboBoxAnforderung.GotFocus, NumUpDownSchutzpegel.GotFocus
        PruefeVerschaltung()
    End Sub

    ''' <summary>
    ''' Returns True at once when the connection has not changed, and clears the flag otherwise.
    ''' With no type chosen, it refreshes the list and returns True. Otherwise it reloads the
    ''' matching types and checks that the current ID is still among them. If the query itself
    ''' fails, the check passes.
    ''' </summary>
    Private Function PruefeVerschaltung() As Boolean
        Dim valList As New List(Of Verbraucher.clsVerbraucherDB.stcVerbraucher)
        Dim found As Boolean

        If Not AnschlussGaendert Then
            PruefeVerschaltung = True
            Exit Function
        End If
        AnschlussGaendert = False
        If _verbraucherID <= 0 Then
            Update()
            PruefeVerschaltung = True
            Exit Function
        End If
        If VerbraucherListeZuVerschaltung(valList) Then
            found = False
            For Each valValue In valList
                If valValue.VerbraucherID = _verbraucherID Then
                    found = True
                    Exit For
                End If
            Next
            If Not found Then
                ' Yes clears the type and refreshes the list so a new type can be picked. No keeps
                ' the type, sets the flag again so the next focus or Accept repeats the check, and
                ' moves focus to the phase options. Both answers return False, which stops Accept.
                If Anwendung.Rueckfrage(String.Format(Anwendung.Translate("Der bisherige Verbraucher '{0}' paßt nicht mehr zum Anschluss oder zum Netzsystem!" & vbCrLf & vbCrLf & "Möchten sie einen neuen Verbraucher wählen?"), _verbraucherDB.GetVerbraucherName(_verbraucherID)), "", MessageBoxButton.YesNo, Nothing) = MessageBoxResult.Yes Then
                    _verbraucherID = 0
                    Update()
                    ComboBoxVerbraucher.Focus()
                Else
                    AnschlussGaendert = True
                    CheckBoxL1.Focus()
                End If
                PruefeVerschaltung = False
                Exit Function
            End If
        End If
        PruefeVerschaltung = True
    End Function

    ''' <summary>
    ''' Closes the database opened in the Netz setter, whichever button closed the dialog.
    ''' </summary>
    Private Sub dlgVerbraucher_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        If Not _verbraucherDB Is Nothing Then
            _verbraucherDB.Close()
        End If
    End Sub

    ''' <summary>
    ''' One list entry with name, rendered symbol and type ID. Its properties do not raise change
    ''' notifications, so Update replaces entries instead of changing them.
    ''' </summary>
    Public Class VerbraucherTyp
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Private _name As String

        Public Property VerbraucherBitmap() As RenderTargetBitmap
            Get
                Return _verbraucherBitmap
            End Get
            Set(ByVal value As RenderTargetBitmap)
                _verbraucherBitmap = value
            End Set
        End Property
        Private _verbraucherBitmap As RenderTargetBitmap

        Public Property VerbraucherID() As Integer
            Get
                Return _verbraucherID
            End Get
            Set(ByVal value As Integer)
                _verbraucherID = value
            End Set
        End Property
        Private _verbraucherID As Integer
    End Class


End Class
