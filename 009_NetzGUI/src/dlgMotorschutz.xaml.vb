' Edits a motor-protection object (clsMotorschutz) in a WPF dialog. The object is assigned through
' the Motorschutz property; the Loaded handler translates the captions, fills the class list and
' then calls Update to copy the object's values into the controls. The setting, maximum setting
' and Imax/Imin ratio handlers adjust one another so the setting stays between maximum divided by
' ratio and maximum. The shared InitValue flag stops those handlers from reacting to values the
' code sets itself. Accept writes the controls back to the object and deletes its import entries;
' a selection dialog can refill the controls.
Imports System.Windows

Imports SyviNor
Imports SyviNor.clsTools

Imports Netzeditor
Imports Netzeditor.clsDef
Imports InstromKernel.Anwendung

Partial Public Class dlgMotorschutz
    Private _Motorschutz As clsMotorschutz

    ''' <summary>
    ''' The setter only stores the reference and does not refresh the controls; Update copies the
    ''' values once the dialog is loaded.
    ''' </summary>
    Public Property Motorschutz As clsMotorschutz
        Get
            Return _Motorschutz
        End Get
        Set(value As clsMotorschutz)
            _Motorschutz = value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing unless an object is assigned and the window is loaded, because the combo items
    ''' are added in the Loaded handler. The object is also handed to bbc and vcc, whose
    ''' AcceptChanges calls run on Accept.
    ''' </summary>
    Private Sub Update()
        Try
            If _Motorschutz IsNot Nothing And IsLoaded Then
                With _Motorschutz
                    SetDialogControls(.Param_Klasse, .Param_Kurzschlussschutz, .Param_Wert, .Param_Max, .Param_Verh, .Param_Kurzschlussausloesung, .Param_Schaltvermoegen, .IstDefiniert)
                End With

                bbc.Objekt = _Motorschutz
                vcc.VerteilerObjekt = _Motorschutz
            End If
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' True while the code is setting control values itself, so the ValueChanged and Click handlers
    ''' ignore those changes instead of recalculating.
    ''' </summary>
    Private InitValue As Boolean

    ''' <summary>
    ''' For an undefined object, class "10A", setting 2.5 and maximum 4 replace the stored values.
    ''' Ratio, short-circuit trip and breaking capacity are always taken as given.
    ''' </summary>
    Private Sub SetDialogControls(Klasse As String, Kurzschlussschutz As Boolean, Einstellwert As Double, Einstellwert_max As Double, Einstellwert_verh As Double, Kurzschlussausloesung As Double, Schaltvermoegen As Double, IstDefiniert As Boolean)
        Try
            InitValue = True

            ComboBoxKlasse.SelectedValue = IIf(IstDefiniert, Klasse, "10A")
            CheckBoxKurzschlussschutz.IsChecked = Kurzschlussschutz
            SetKurzschlussVisibility(Kurzschlussschutz)
            PhyUpDownEinstellwert.Value = IIf(IstDefiniert, Einstellwert, 2.5)
            PhyUpDownEinstellwert_max.Value = IIf(IstDefiniert, Einstellwert_max, 4)
            NumUpDownEinstellwert_verh.Value = Einstellwert_verh
            NumUpDownKurzschlussausloesung.Value = Kurzschlussausloesung
            PhyUpDownSchaltvermoegen.Value = Schaltvermoegen

        Catch ex As Exception
            AppError.Message(ex, False)
        Finally
            ' Reset in Finally, so an exception cannot leave the change handlers switched off.
            InitValue = False
        End Try
    End Sub

    Private Sub SetKurzschlussVisibility(Kurzschlussschutz As Boolean)
        If Kurzschlussschutz = True Then
            lblKurzschlussausloesung.Visibility = System.Windows.Visibility.Visible
            NumUpDownKurzschlussausloesung.Visibility = System.Windows.Visibility.Visible
        Else
            lblKurzschlussausloesung.Visibility = System.Windows.Visibility.Collapsed
            NumUpDownKurzschlussausloesung.Visibility = System.Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub dlgMotorschutz_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Me.Title = clsETNetz.ClassIDName(enmClassID.Motorschutz)
            GroupBoxEigenschaften.Header = Translate("Eigenschaften")

            CheckBoxKurzschlussschutz.Content = Translate("Kurzschlussschutz")
            lblKlasse.Content = Translate("Klasse")
            lblEinstellwert.Content = Translate("Einstellwert")
            lblEinstellwert_verh.Content = "Imax / Imin"
            lblEinstellwert_max.Content = Translate("Einstellwert") + " " + Translate("max")
            lblKurzschlussausloesung.Content = "I>> / Imax"
            lblSchaltvermoegen.Content = Translate("Schaltvermögen")

            ButtonAuswahl.Content = Translate("Auswahl")

            ButtonAccept.Content = Translate("Übernehmen")
            ButtonCancel.Content = Translate("Abbrechen")

            ' These items must exist before Update sets SelectedValue.
            ComboBoxKlasse.Items.Add("5")
            ComboBoxKlasse.Items.Add("10A")
            ComboBoxKlasse.Items.Add("10")
            ComboBoxKlasse.Items.Add("20")
            ComboBoxKlasse.Items.Add("30")
            ComboBoxKlasse.Items.Add("40")

            Update()

        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        DialogResult = False
        Close()
    End Sub

    ''' <summary>
    ''' bbc accepts its changes before the parameters are written and vcc after them. DialogResult
    ''' is True even when no object is assigned.
    ''' </summary>
    Private Sub ButtonAccept_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        If _Motorschutz IsNot Nothing And IsLoaded Then
            bbc.AcceptChanges()

            With _Motorschutz
                ' Values are assigned without explicit conversion, so VB's implicit conversion
                ' from the control values applies.
                .Param_Klasse = ComboBoxKlasse.SelectedValue
                .Param_Wert = PhyUpDownEinstellwert.Value
                .Param_Max = PhyUpDownEinstellwert_max.Value
                .Param_Kurzschlussausloesung = NumUpDownKurzschlussausloesung.Value
                .Param_Verh = NumUpDownEinstellwert_verh.Value
                .Param_Schaltvermoegen = PhyUpDownSchaltvermoegen.Value
                .Param_Kurzschlussschutz = CheckBoxKurzschlussschutz.IsChecked
            End With

            vcc.AcceptChanges()

            ' Once the user has accepted edited parameters, the object's import entries are
            ' removed from its network's Anlage.
            _Motorschutz.Netz.Anlage.DeleteImportEintraege(_Motorschutz)
        End If
        DialogResult = True
        Close()
    End Sub

    Private Sub CheckBoxKurzschlussschutz_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckBoxKurzschlussschutz.Click
        If InitValue = False Then
            SetKurzschlussVisibility(CheckBoxKurzschlussschutz.IsChecked)
        End If
    End Sub

    Private Sub PhyUpDownEinstellwert_ValueChanged(newValue As Double) Handles PhyUpDownEinstellwert.ValueChanged
        If InitValue = False Then
            InitValue = True

            ' Only runs when the setting and the ratio are both positive, so the division below
            ' never divides by zero.
            If PhyUpDownEinstellwert.Value > 0 AndAlso NumUpDownEinstellwert_verh.Value > 0 Then
                ' Example with maximum 4 and ratio 2: a setting of 5 raises the maximum to 5. A
                ' setting of 1.5 is below 4/2 = 2, so the maximum becomes ZahlSignifikant(3, 3).
                If PhyUpDownEinstellwert.Value > PhyUpDownEinstellwert_max.Value Then
                    PhyUpDownEinstellwert_max.Value = PhyUpDownEinstellwert.Value
                ElseIf PhyUpDownEinstellwert.Value < PhyUpDownEinstellwert_max.Value / NumUpDownEinstellwert_verh.Value Then
                    PhyUpDownEinstellwert_max.Value = ZahlSignifikant(PhyUpDownEinstellwert.Value * NumUpDownEinstellwert_verh.Value, 3)
                End If
            End If

            InitValue = False
        End If
    End Sub

    Private Sub PhyUpDownEinstellwert_max_ValueChanged(newValue As Double) Handles PhyUpDownEinstellwert_max.ValueChanged
        ' With setting 2.5 and ratio 2: a maximum of 2 lowers the setting to 2. A maximum of 6
        ' exceeds 2.5 × 2 = 5, so the setting becomes ZahlSignifikant(3, 3).
        If InitValue = False AndAlso PhyUpDownEinstellwert_max.Value > 0 AndAlso NumUpDownEinstellwert_verh.Value > 0 Then
            InitValue = True

            If PhyUpDownEinstellwert.Value > PhyUpDownEinstellwert_max.Value Then
                PhyUpDownEinstellwert.Value = PhyUpDownEinstellwert_max.Value
            ElseIf PhyUpDownEinstellwert_max.Value > PhyUpDownEinstellwert.Value * NumUpDownEinstellwert_verh.Value Then
                PhyUpDownEinstellwert.Value = ZahlSignifikant(PhyUpDownEinstellwert_max.Value / NumUpDownEinstellwert_verh.Value, 3)
            End If

            InitValue = False
        End If
    End Sub

    ''' <summary>
    ''' Only raises the setting and never changes the maximum. For example, with maximum 4 and ratio
    ''' 1.2, the lower bound is ZahlSignifikant(3.333…, 3), and a setting of 2.5 is lifted to it.
    ''' </summary>
    Private Sub NumUpDownEinstellwert_verh_ValueChanged(newValue As Double) Handles NumUpDownEinstellwert_verh.ValueChanged
        If InitValue = False Then
            InitValue = True

            If PhyUpDownEinstellwert_max.Value > 0 AndAlso PhyUpDownEinstellwert.Value > 0 AndAlso NumUpDownEinstellwert_verh.Value > 0 Then
                Dim EinstellwertMin As Double = ZahlSignifikant(PhyUpDownEinstellwert_max.Value / NumUpDownEinstellwert_verh.Value, 3)

                If PhyUpDownEinstellwert.Value < EinstellwertMin Then
                    PhyUpDownEinstellwert.Value = EinstellwertMin
                End If
            End If

            InitValue = False
        End If
    End Sub

    Private Sub ButtonAuswahl_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAuswahl.Click
        ' The selection dialog starts from the currently chosen class and maximum setting.
        Dim dlg As New dlgMotorschutzAuswahl(ComboBoxKlasse.SelectedValue, PhyUpDownEinstellwert_max.Value)

        dlg.Owner = Me
        If dlg.ShowDialog = True Then
            With dlg.MotorschutzDS
                ' The selected minimum setting becomes the setting. Breaking capacity is
                ' multiplied by 1000, and IstDefiniert is True so that no defaults replace the
                ' selection.
                SetDialogControls(.Klasse, .Kurzschlussschutz, .Einstellwert_min, .Einstellwert_max, .Einstellwert_verh, _
                                  .Kurzschlussausloesung, 1000 * .Schaltvermoegen, True)
            End With
        End If
    End Sub
End Class
