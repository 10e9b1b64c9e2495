' A WPF control that edits a VerteilerObjekt's mounting data: the row-mount module flag, the
' per-device mounting size, width and height, and the pole and device counts. Assigning
' VerteilerObjekt loads the object's values into the controls. AcceptChanges writes the edited
' values back, so the object stays unchanged until it is called. Changing the pole selection
' refills the device list and resets the size to the default for that pole count.
Imports Netzeditor
Imports InstromKernel

Partial Public Class VerteilerConfigCtrlKlemme
    Private _vo As VerteilerObjekt = Nothing
    Private _bbc As BezeichnungBMKCtrl
    ''' <summary>
    ''' Pairs a count with its display text; ToString returns the text, which is what the combobox
    ''' shows.
    ''' </summary>
    Private Structure ComboboxEintrag
        Public Bezeichnung As String
        Public Anzahl As Integer
        Public Overrides Function ToString() As String
            Return Bezeichnung
        End Function
    End Structure

    ''' <summary>
    ''' The setter loads the controls at once, so the control must already be initialized; assigning
    ''' Nothing leaves the controls as they were.
    ''' </summary>
    Public Property VerteilerObjekt As Netzeditor.VerteilerObjekt
        Get
            Return _vo
        End Get
        Set(value As Netzeditor.VerteilerObjekt)
            _vo = value
            initializeValues()
        End Set
    End Property
    ''' <summary>
    ''' Reads the count from the selected entry, else the stored pole count of the object, else 0
    ''' when no object is set.
    ''' </summary>
    Private Property AnzahlPole As Integer
        Get
            If Not ComboBoxAnzahlPole.SelectedItem Is Nothing Then
                Dim comboBoxEintrag As ComboboxEintrag = DirectCast(ComboBoxAnzahlPole.SelectedItem, ComboboxEintrag)
                Return comboBoxEintrag.Anzahl
            ElseIf Not _vo Is Nothing Then
                Return _vo.Param_AnzahlPole
            Else
                Return 0
            End If
        End Get
        Set(value As Integer)
            ' Selects the first entry whose count matches; if none matches, the selection is
            ' cleared and the getter falls back to the stored value.
            For i = 0 To ComboBoxAnzahlPole.Items.Count - 1
                Dim comboBoxEintrag As ComboboxEintrag = DirectCast(ComboBoxAnzahlPole.Items(i), ComboboxEintrag)
                If comboBoxEintrag.Anzahl = value Then
                    ComboBoxAnzahlPole.SelectedIndex = i
                    Exit Property
                End If
            Next
            ComboBoxAnzahlPole.SelectedIndex = -1
        End Set
    End Property
    ''' <summary>
    ''' Device count of the selected entry, found through SelectedIndex rather than SelectedItem.
    ''' </summary>
    Private Property AnzahlGeraete As Integer
        Get
            If ComboBoxAnzahlGeraete.SelectedIndex >= 0 Then
                Dim comboBoxEintrag As ComboboxEintrag = DirectCast(ComboBoxAnzahlGeraete.SelectedItem, ComboboxEintrag)
                Return comboBoxEintrag.Anzahl
            Else
                ' With no selection the device count falls back to 1. The pole count getter falls
                ' back to the stored pole count.
                Return 1
            End If
        End Get
        Set(value As Integer)
            ' Same matching as the pole setter; an unmatched value clears the selection, so the
            ' getter then yields 1.
            For i = 0 To ComboBoxAnzahlGeraete.Items.Count - 1
                Dim comboBoxEintrag As ComboboxEintrag = DirectCast(ComboBoxAnzahlGeraete.Items(i), ComboboxEintrag)
                If comboBoxEintrag.Anzahl = value Then
                    ComboBoxAnzahlGeraete.SelectedIndex = i
                    Exit Property
                End If
            Next
            ComboBoxAnzahlGeraete.SelectedIndex = -1
        End Set
    End Property
    Public Property bbc As BezeichnungBMKCtrl
        Get
            Return _bbc
        End Get
        Set(value As BezeichnungBMKCtrl)
            _bbc = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub
    
    Private Sub initializeValues()
        If Not _vo Is Nothing Then
            ' The handler is detached while the pole list is refilled and the stored pole count is
            ' selected. Otherwise its handler would refill the device list and overwrite the stored
            ' PLE with the default for that pole count.
            RemoveHandler ComboBoxAnzahlPole.SelectionChanged, AddressOf ComboBoxAnzahlPole_SelectionChanged
            cbIsReiheneinbaumodul.IsChecked = _vo.IsReiheneinbaumodul
            PLENumUpDown.Value = _vo.PLE
            BreiteNumUpDown.Value = _vo.VAPBreite
            HoeheNumUpDown.Value = _vo.VAPHoehe

            ' These run before the lists are refilled, so they can only match entries left from an
            ' earlier load. When the count grid stays collapsed, this is the only selection made.
            AnzahlPole = _vo.Param_AnzahlPole
            AnzahlGeraete = _vo.Param_AnzahlGeraete

            ShowPLE_Groesse()

            ' The counts are shown only if some choice exists. For example, a maximum of 1 pole
            ' with at most 1 device at the minimum pole count collapses the grid.
            If _vo.AnzahlGeraete_max(_vo.AnzahlPole_min) > 1 OrElse _vo.AnzahlPole_max > 1 Then

                GridAnzahl.Visibility = Windows.Visibility.Visible

                PopulateAnzahlPole()

                ' Reselected after the refill and before the handler is reattached, so loading
                ' never replaces the stored size with a default. If the grid is collapsed, the
                ' handler stays detached.
                AnzahlPole = _vo.Param_AnzahlPole
                AddHandler ComboBoxAnzahlPole.SelectionChanged, AddressOf ComboBoxAnzahlPole_SelectionChanged

                ' The refill selects the first entry, so the stored device count is applied after
                ' it.
                PopulateAnzahlGeraete(AnzahlPole)
                AnzahlGeraete = _vo.Param_AnzahlGeraete
            Else
                GridAnzahl.Visibility = Windows.Visibility.Collapsed
            End If

            If _vo.CanChangeReiheneinbaumodul Then
                LabelNurPLE.Visibility = Windows.Visibility.Collapsed
                LabelNurGroesse.Visibility = Windows.Visibility.Collapsed
                cbIsReiheneinbaumodul.Visibility = Windows.Visibility.Visible
            ElseIf _vo.IsReiheneinbaumodul Then
                'Reiheneinbaumodul (immer Reiheneinbaumodul und nicht änderbar)
                LabelNurGroesse.Visibility = Windows.Visibility.Collapsed
                LabelNurPLE.Visibility = Windows.Visibility.Visible
                cbIsReiheneinbaumodul.Visibility = Windows.Visibility.Collapsed
            Else
                LabelNurGroesse.Visibility = Windows.Visibility.Visible
                LabelNurPLE.Visibility = Windows.Visibility.Collapsed
                cbIsReiheneinbaumodul.Visibility = Windows.Visibility.Collapsed
            End If
        End If
    End Sub
    Private Sub ShowPLE_Groesse()
        If cbIsReiheneinbaumodul.IsChecked Then
            GridPLE.Visibility = Windows.Visibility.Visible
            GridGroesse.Visibility = Windows.Visibility.Collapsed
        Else
            GridPLE.Visibility = Windows.Visibility.Collapsed
            GridGroesse.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub PopulateAnzahlPole()
        ComboBoxAnzahlPole.Items.Clear()
        ' Inclusive range; for example, a minimum of 1 and a maximum of 3 gives three entries
        ' labelled via "{0}-polig". With a single entry, the box is disabled.
        For i = VerteilerObjekt.AnzahlPole_min To VerteilerObjekt.AnzahlPole_max
            Dim eintrag As ComboboxEintrag
            eintrag.Bezeichnung = Anwendung.Translate("{0}-polig", CStr(i))
            eintrag.Anzahl = i
            ComboBoxAnzahlPole.Items.Add(eintrag)
        Next
        ComboBoxAnzahlPole.IsEnabled = ComboBoxAnzahlPole.Items.Count > 1
    End Sub
    Private Sub PopulateAnzahlGeraete(AnzahlPole As Integer)
        ComboBoxAnzahlGeraete.Items.Clear()
        ' Entries run from 1 to the maximum device count for the given pole count. The first entry
        ' (1 device) is preselected, and a single entry disables the box.
        For i = 1 To VerteilerObjekt.AnzahlGeraete_max(AnzahlPole)
            Dim eintrag As ComboboxEintrag
            eintrag.Bezeichnung = CStr(i)
            eintrag.Anzahl = i
            ComboBoxAnzahlGeraete.Items.Add(eintrag)
        Next
        ComboBoxAnzahlGeraete.SelectedIndex = 0
        ComboBoxAnzahlGeraete.IsEnabled = ComboBoxAnzahlGeraete.Items.Count > 1
    End Sub
    ''' <summary>
    ''' Needs a VerteilerObjekt to be set. The flag is written first, so the check below uses its
    ''' new state. Width and height are stored only for objects that are not row-mount modules.
    ''' </summary>
    Public Sub AcceptChanges()
        If _vo.CanChangeReiheneinbaumodul Then
            _vo.SetReiheneinbaumodul(cbIsReiheneinbaumodul.IsChecked)
        End If
        _vo.PLE = PLENumUpDown.Value
        ' Falls back to the stored pole count when nothing is selected, so an empty list writes
        ' the old value back.
        _vo.Param_AnzahlPole = AnzahlPole
        _vo.Param_AnzahlGeraete = AnzahlGeraete
        If Not _vo.IsReiheneinbaumodul Then
            _vo.VAPBreite = BreiteNumUpDown.Value
            _vo.VAPHoehe = HoeheNumUpDown.Value
        End If
    End Sub

    ''' <summary>
    ''' Fills the labels and tooltip with translated text once the control is loaded.
    ''' </summary>
    Private Sub VerteilerConfigCtrlKlemme_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        LayoutRoot.Header = Anwendung.Translate("Angaben zur Verteilung")
        LabelNurGroesse.Content = Anwendung.Translate("Einbaumaße") & ":"
        LabelNurPLE.Content = Anwendung.Translate("Reiheneinbaumodul") & ":"
        cbIsReiheneinbaumodul.Content = Anwendung.Translate("Reiheneinbaumodul")
        LabelHoehe.Content = Anwendung.Translate("Höhe")
        LabelBreite.Content = Anwendung.Translate("Breite")
        LabelPLEPraefix.Content = Anwendung.Translate("Einbaumaß je Gerät")
        LabelAnzahlPole.Content = Anwendung.Translate("Anzahl Pole")
        LabelAnzahlGeraete.Content = Anwendung.Translate("Anzahl Geräte")
        ButtonPLEDefault.ToolTip = Anwendung.Translate("Standard-/Vorgabewert setzen")
    End Sub

    ''' <summary>
    ''' Only switches which input grid is visible; the object gets the flag in AcceptChanges.
    ''' </summary>
    Private Sub cbIsReiheneinbaumodul_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cbIsReiheneinbaumodul.Click
        ShowPLE_Groesse()
    End Sub

    Private Sub ButtonPLEDefault_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonPLEDefault.Click
        ' Uses the default for the pole count that is currently selected.
        PLENumUpDown.Value = _vo.PLEDefault(AnzahlPole)
    End Sub

    ''' <summary>
    ''' Attached only by initializeValues. Each user change of the pole count resets the device
    ''' count to 1 and overwrites any size entered by hand with the default.
    ''' </summary>
    Private Sub ComboBoxAnzahlPole_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        PopulateAnzahlGeraete(AnzahlPole)
        PLENumUpDown.Value = _vo.PLEDefault(AnzahlPole)
    End Sub
End Class
