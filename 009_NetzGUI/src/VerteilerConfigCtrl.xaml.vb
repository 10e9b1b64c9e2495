' Edits a VerteilerObjekt in a WPF control. Assigning the object copies its module flag, PLE, size
' and pole and device counts into the inputs, and AcceptChanges writes them back. The pole list is
' built from the object's pole range and, through its selection handler, drives the device list
' and the PLE default. Show_VAP and ShowPLE_Groesse choose which PLE and size panels and
' fixed-state labels are visible from VAP_Visible, the checkbox and whether the object allows
' changing the module flag. Both Show_VAP and AcceptChanges read the assigned object directly.
Imports System.Windows
Imports Netzeditor
Imports InstromKernel

Public Class VerteilerConfigCtrl
    ''' <summary>
    ''' Combobox item: ToString supplies the shown text, and Anzahl carries the count that the
    ''' getters read back. Items.Add stores a boxed copy, so one local variable can be reused for
    ''' every entry.
    ''' </summary>
    Private Structure ComboboxEintrag
        Dim Bezeichnung As String
        Dim Anzahl As Integer

        Public Overrides Function ToString() As String
            Return Bezeichnung
        End Function
    End Structure

    ''' <summary>
    ''' Assigning through the property refills every input, so the object is read once at assignment
    ''' and not kept in sync afterwards.
    ''' </summary>
    Private _vo As VerteilerObjekt = Nothing
    Public Property VerteilerObjekt As VerteilerObjekt
        Get
            Return _vo
        End Get
        Set(value As VerteilerObjekt)
            _vo = value
            Call initializeValues()
        End Set
    End Property

    ''' <summary>
    ''' Starts True. The setter skips Show_VAP when the value is unchanged.
    ''' </summary>
    Private _VAP_Visible As Boolean = True
    Public Property VAP_Visible As Boolean
        Get
            Return _VAP_Visible
        End Get
        Set(value As Boolean)
            If value = _VAP_Visible Then Exit Property
            _VAP_Visible = value
            Call Show_VAP()
        End Set
    End Property

    Private Property AnzahlPole As Integer
        Get
            ' With no selection, the pole count reads as the stored count and the device count as 1.
            If ComboBoxAnzahlPole.SelectedItem IsNot Nothing Then
                Return DirectCast(ComboBoxAnzahlPole.SelectedItem, ComboboxEintrag).Anzahl
            ElseIf _vo IsNot Nothing Then : Return _vo.Param_AnzahlPole
            Else : Return 0
            End If
        End Get
        Set(value As Integer)
            ' Selects by count, not by position. A count missing from the list, or an empty list,
            ' clears the selection, and the getter then falls back to the stored count. Example:
            ' list 2..4 and value 1 gives index -1.
            For index = 0 To ComboBoxAnzahlPole.Items.Count - 1
                If DirectCast(ComboBoxAnzahlPole.Items(index), VerteilerConfigCtrl.ComboboxEintrag).Anzahl = value Then
                    ComboBoxAnzahlPole.SelectedIndex = index
                    Exit Property
                End If
            Next
            ComboBoxAnzahlPole.SelectedIndex = -1
        End Set
    End Property

    Private Property AnzahlGeraete As Integer
        Get
            ' No selection reads as one device, so AcceptChanges writes 1 when no entry matched.
            If ComboBoxAnzahlGeraete.SelectedIndex >= 0 Then
                Return DirectCast(ComboBoxAnzahlGeraete.SelectedItem, ComboboxEintrag).Anzahl
            Else : Return 1
            End If
        End Get
        Set(value As Integer)
            For index = 0 To ComboBoxAnzahlGeraete.Items.Count - 1
                If DirectCast(ComboBoxAnzahlGeraete.Items(index), VerteilerConfigCtrl.ComboboxEintrag).Anzahl = value Then
                    ComboBoxAnzahlGeraete.SelectedIndex = index
                    Exit Property
                End If
            Next
            ComboBoxAnzahlGeraete.SelectedIndex = -1
        End Set
    End Property

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub initializeValues()
        If _vo Is Nothing Then Exit Sub

        cbIsReiheneinbaumodul.IsChecked = _vo.IsReiheneinbaumodul

        PLENumUpDown.Value = _vo.PLE
        BreiteNumUpDown.Value = _vo.VAPBreite
        HoeheNumUpDown.Value = _vo.VAPHoehe

        ' Set before the lists are refilled below. When the count grid stays collapsed, these
        ' values are only matched against whatever entries the comboboxes already hold.
        AnzahlPole = _vo.Param_AnzahlPole
        AnzahlGeraete = _vo.Param_AnzahlGeraete

        ' The count grid shows when a choice exists: more than one device at the smallest pole
        ' count, or a pole maximum above one. Example: poles 1..1 with at most one device gives a
        ' collapsed grid.
        If _vo.AnzahlGeraete_max(_vo.AnzahlPole_min) > 1 OrElse _vo.AnzahlPole_max > 1 Then
            GridAnzahl.Visibility = Windows.Visibility.Visible

            ' Detached while the pole list is refilled and the stored pole count is selected, so
            ' that the change does not refill the device list and overwrite the PLE value loaded
            ' from the object with the pole default. The handler is attached only here, so pole
            ' changes take effect only after the control has been filled once.
            RemoveHandler ComboBoxAnzahlPole.SelectionChanged, AddressOf ComboBoxAnzahlPole_SelectionChanged
            Call PopulateAnzahlPole()
            AnzahlPole = _vo.Param_AnzahlPole
            AddHandler ComboBoxAnzahlPole.SelectionChanged, AddressOf ComboBoxAnzahlPole_SelectionChanged

            ' Refilling for the chosen pole count selects the first entry. The next line then
            ' replaces it with the stored count if that count lies in 1..max.
            Call PopulateAnzahlGeraete(AnzahlPole)
            AnzahlGeraete = _vo.Param_AnzahlGeraete

        Else : GridAnzahl.Visibility = Windows.Visibility.Collapsed
        End If

        ' Runs last because ShowPLE_Groesse reads the checkbox state set above.
        Call Show_VAP()
    End Sub

    Private Sub Show_VAP()
        ' Hidden mode collapses the labels, the checkbox and both panels whatever the object
        ' holds.
        If Not VAP_Visible Then
            LabelNurGroesse.Visibility = Windows.Visibility.Collapsed
            LabelNurPLE.Visibility = Windows.Visibility.Collapsed
            cbIsReiheneinbaumodul.Visibility = Windows.Visibility.Collapsed
            GridPLE.Visibility = Windows.Visibility.Collapsed
            GridGroesse.Visibility = Windows.Visibility.Collapsed

            Exit Sub
        End If

        Call ShowPLE_Groesse()

        ' Three cases: a changeable flag gives an editable checkbox and no label; a fixed module
        ' gives the PLE label; a fixed non-module gives the size label.
        If _vo.CanChangeReiheneinbaumodul Then
            LabelNurPLE.Visibility = Windows.Visibility.Collapsed
            LabelNurGroesse.Visibility = Windows.Visibility.Collapsed
            cbIsReiheneinbaumodul.Visibility = Windows.Visibility.Visible
        Else
            If _vo.IsReiheneinbaumodul Then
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
        ' IsChecked is a nullable Boolean, so an unset value counts as False and shows the size
        ' panel.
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
        Dim entry As ComboboxEintrag

        ' Adds one entry per count from min to max inclusive, so 1 to 4 gives four entries. The
        ' list is disabled when only one choice exists.
        For pole As Integer = VerteilerObjekt.AnzahlPole_min To VerteilerObjekt.AnzahlPole_max
            entry.Bezeichnung = Anwendung.Translate("{0}-polig", CStr(pole))
            entry.Anzahl = pole
            ComboBoxAnzahlPole.Items.Add(entry)
        Next

        ComboBoxAnzahlPole.IsEnabled = ComboBoxAnzahlPole.Items.Count > 1
    End Sub

    Private Sub PopulateAnzahlGeraete(ByVal AnzahlPole As Integer)
        ComboBoxAnzahlGeraete.Items.Clear()

        Dim entry As ComboboxEintrag

        ' Device counts run from 1 to the object's maximum for the given pole count.
        For geraete As Integer = 1 To VerteilerObjekt.AnzahlGeraete_max(AnzahlPole)
            entry.Bezeichnung = CStr(geraete)
            entry.Anzahl = geraete
            ComboBoxAnzahlGeraete.Items.Add(entry)
        Next

        ' Selecting the first entry resets the device count to one each time the list is refilled.
        ComboBoxAnzahlGeraete.SelectedIndex = 0
        ComboBoxAnzahlGeraete.IsEnabled = ComboBoxAnzahlGeraete.Items.Count > 1
    End Sub

    ''' <summary>
    ''' Sets the module flag first so the check below sees the new state. PLE is always written.
    ''' Width and height are written only when the object is not a Reiheneinbaumodul, so values in
    ''' the hidden size panel are ignored.
    ''' </summary>
    Public Sub AcceptChanges()
        If _vo.CanChangeReiheneinbaumodul Then _vo.SetReiheneinbaumodul(cbIsReiheneinbaumodul.IsChecked.Value)
        _vo.PLE = PLENumUpDown.Value
        _vo.Param_AnzahlPole = AnzahlPole
        _vo.Param_AnzahlGeraete = AnzahlGeraete

        If _vo.IsReiheneinbaumodul Then Exit Sub
        _vo.VAPBreite = BreiteNumUpDown.Value
        _vo.VAPHoehe = HoeheNumUpDown.Value
    End Sub

    Private Sub VerteilerConfigCtrl_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        ' Labels are translated in code on each Loaded event.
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

    Private Sub cbIsReiheneinbaumodul_Click(sender As Object, e As Windows.RoutedEventArgs) Handles cbIsReiheneinbaumodul.Click
        Call ShowPLE_Groesse()
    End Sub

    Private Sub ButtonPLEDefault_Click(sender As Object, e As Windows.RoutedEventArgs) Handles ButtonPLEDefault.Click
        ' The default depends on the selected pole count, or on the stored count when nothing is
        ' selected.
        PLENumUpDown.Value = _vo.PLEDefault(AnzahlPole)
    End Sub

    ''' <summary>
    ''' Wired only in initializeValues, not through Handles. A new pole count refills the device
    ''' list back to one device and replaces any manually entered PLE with the default for that pole
    ''' count.
    ''' </summary>
    Private Sub ComboBoxAnzahlPole_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        Call PopulateAnzahlGeraete(AnzahlPole)
        PLENumUpDown.Value = _vo.PLEDefault(AnzahlPole)
    End Sub
End Class
