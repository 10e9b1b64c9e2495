' A WPF dialog that edits the supply settings held on a clsNetz object: voltages, the TN/TT
' system, low-voltage or transformer supply, short-circuit data, transformer data and earth
' resistance. Update copies model values into the controls, but only once both Netz and
' Netzeinspeisung are set and the window has loaded, so Window_Loaded ends by calling it. Each
' value handler writes its control straight back into _netz with unit scaling, and InitValue
' blocks those writes while Update is filling the controls. The voltage handlers keep Param_Un and
' Param_Ub linked through the slider percentage and then call Update to refresh the paired fields.
#Region "Imports"

Imports System
Imports System.Windows
Imports System.Windows.Controls

#End Region ' Imports

Partial Public Class dlgNetzeinspeisung

#Region "Variablen"

    ''' <summary>
    ''' Its only role in this class is as a gate: Update and every write-back handler do nothing
    ''' until it is non-null.
    ''' </summary>
    Private _netzeinspeisung As Netzeditor.clsNetzeinspeisung = Nothing
    ''' <summary>
    ''' The model that Update reads and the handlers write to. Window_Loaded dereferences it without
    ''' a check, so it must be set before the window loads.
    ''' </summary>
    Private _netz As Netzeditor.clsNetz = Nothing
    ''' <summary>
    ''' True only while Update is pushing model values into the controls. The value handlers skip
    ''' their write-back while it is set, so the values Update assigns are not parsed and rescaled
    ''' into the model again, and the voltage handlers do not re-enter Update.
    ''' </summary>
    Private InitValue As Boolean = False

#End Region ' Variablen

#Region "Properties"

    Public Property Netzeinspeisung() As Netzeditor.clsNetzeinspeisung
        Set(ByVal value As Netzeditor.clsNetzeinspeisung)
            _netzeinspeisung = value
            ' Before the window has loaded, this Update call does nothing. The controls are filled
            ' later from Window_Loaded.
            Update()
        End Set
        Get
            Return _netzeinspeisung
        End Get
    End Property

    Public Property Netz() As Netzeditor.clsNetz
        Set(ByVal value As Netzeditor.clsNetz)
            _netz = value
            Update()
        End Set
        Get
            Return _netz
        End Get
    End Property

#End Region ' Properties

#Region "Methoden"

    Private Sub Update()
        ' All three conditions must hold. Properties assigned before ShowDialog are picked up by
        ' the Update call at the end of Window_Loaded.
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing AndAlso Me.IsLoaded Then
            InitValue = True

            Me.PhyUpDownNennspannung1.Value = _netz.Param_Un0
            Me.PhyUpDownNennspannung2.Value = _netz.Param_Un
            Me.PhyUpDownBetriebsspannung1.Value = _netz.Param_Ub0
            Me.PhyUpDownBetriebsspannung2.Value = _netz.Param_Ub
            ' The slider holds the percentage by which Ub exceeds Un, rounded by CInt. For
            ' example, Un 400 and Ub 420 give 100*(1.05-1) = 5. Param_Un must be nonzero, or the
            ' ratio is not finite and CInt cannot convert it.
            Me.SliderDifferenz.Value = CInt(100 * (_netz.Param_Ub / _netz.Param_Un - 1))

            ' Any value other than "NS" selects the transformer option. Likewise, below, any
            ' system other than "TN" is shown as TT.
            If _netz.Param_EinspeisungTyp.Equals("NS") Then
                ' The Checked handlers have no InitValue guard, so if they fire here they write
                ' the same type string back to the model.
                Me.RadioButtonNiederspannungsnetz.IsChecked = True
            Else
                Me.RadioButtonMittelspannungsnetz.IsChecked = True
            End If

            If _netz.Param_NetzSystem.Equals("TN") Then
                Me.RadioButtonTN.IsChecked = True
                If Me.StackPanelTTSystem IsNot Nothing Then Me.StackPanelTTSystem.Visibility = Visibility.Collapsed
                If Me.StackPanelEinspeisung IsNot Nothing Then Me.StackPanelEinspeisung.Visibility = Visibility.Visible

                If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing Then
                    If _netz.Param_EinspeisungTyp = "NS" Then
                        If Me.StackPanelNiederspannung IsNot Nothing Then Me.StackPanelNiederspannung.Visibility = Visibility.Visible
                        If Me.StackPanelMittelspannung IsNot Nothing Then Me.StackPanelMittelspannung.Visibility = Visibility.Collapsed
                    Else
                        If Me.StackPanelNiederspannung IsNot Nothing Then Me.StackPanelNiederspannung.Visibility = Visibility.Collapsed
                        If Me.StackPanelMittelspannung IsNot Nothing Then Me.StackPanelMittelspannung.Visibility = Visibility.Visible
                    End If
                End If

            Else
                Me.RadioButtonTT.IsChecked = True
                If Me.StackPanelTTSystem IsNot Nothing Then Me.StackPanelTTSystem.Visibility = Visibility.Visible
                If Me.StackPanelEinspeisung IsNot Nothing Then Me.StackPanelEinspeisung.Visibility = Visibility.Collapsed
                If Me.StackPanelNiederspannung IsNot Nothing Then Me.StackPanelNiederspannung.Visibility = Visibility.Collapsed
                If Me.StackPanelMittelspannung IsNot Nothing Then Me.StackPanelMittelspannung.Visibility = Visibility.Collapsed
            End If

            ' The control shows 1000 times the model value. The matching handler divides by 1000,
            ' so a round trip leaves the model unchanged.
            Me.PhyUpDownEinpoligerKurzschlussstrom.Value = _netz.Param_Netz_IKQ * 1000
            Me.NumUpDownVGNVerhaeltnisRX.Value = _netz.Param_Netz_RX
            ' Scaled by one million here and divided by one million in
            ' PhyUpDownKurzschlussleistung_ValueChanged.
            Me.PhyUpDownKurzschlussleistung.Value = _netz.Param_Netz_SKQ * 1000000

            Me.PhyUpDownONTNennspannung.Value = _netz.Param_Trafo_Ur
            ' Transformer rating and losses are both shown at 1000 times the model value, and
            ' their handlers divide by 1000.
            Me.PhyUpDownONTNennleistung.Value = _netz.Param_Trafo_Sr * 1000
            Me.NumUpDownONTRelKurzschlussspannung.Value = _netz.Param_Trafo_Uk
            Me.PhyUpDownONTKupferverluste.Value = _netz.Param_Trafo_Pk * 1000
            Me.NumUpDownONTAnzahl.Value = _netz.Param_Trafo_Anzahl

            Me.NumUpDownZulaessigerSpannungsfall.Value = _netz.Param_U_zul

            Me.PhyUpDownWiderstand.Value = _netz.Param_TT_RA

            ' Cleared only at the end of the block, so every control assignment above runs with
            ' the write-back handlers disabled.
            InitValue = False
        End If
    End Sub

#End Region ' Methoden

#Region "Windows-Ereignisse"

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Captions are set in code through the application's translator, using the German text as
        ' the lookup key.
        Me.Title = InstromKernel.Anwendung.Translate("Einstellungen")
        Me.ButtonAccept.Content = InstromKernel.Anwendung.Translate("Übernehmen")
        Me.ButtonCancel.Content = InstromKernel.Anwendung.Translate("Abbrechen")
        Me.ButtonAuswahl.Content = InstromKernel.Anwendung.Translate("Auswahl")

        Me.TabItemSpannungen.Header = InstromKernel.Anwendung.Translate("Spannungen")
        Me.LabelNennspannung.Content = InstromKernel.Anwendung.Translate("Nennspannung")
        Me.LabelBetriebsspannung.Content = InstromKernel.Anwendung.Translate("Betriebsspannung")
        Me.ButtonGleichsetzen.Content = InstromKernel.Anwendung.Translate("Gleichsetzen")

        Me.TabItemKurzschluss.Header = InstromKernel.Anwendung.Translate("Kurzschluss")
        Me.RadioButtonTN.Content = InstromKernel.Anwendung.Translate("TN-System")
        Me.RadioButtonTT.Content = InstromKernel.Anwendung.Translate("TT-System")
        Me.RadioButtonNiederspannungsnetz.Content = InstromKernel.Anwendung.Translate("Niederspannungsnetz")
        Me.RadioButtonMittelspannungsnetz.Content = InstromKernel.Anwendung.Translate("Transformator-Einspeisung")
        Me.LabelEinpoligerKurzschlussstrom.Content = InstromKernel.Anwendung.Translate("Netzkurzschlussstrom (NS)")
        Me.LabelVGNVerhaeltnisRX.Content = InstromKernel.Anwendung.Translate("Verhältnis R/X")
        Me.LabelZulaessigerSpannungsfall.Content = InstromKernel.Anwendung.Translate("Zulässiger Spannungsfall")

        Me.TabItemSonstiges.Header = InstromKernel.Anwendung.Translate("Sonstiges")
        Me.LabelKurzschlussleistung.Content = InstromKernel.Anwendung.Translate("Kurzschlussleistung")
        Me.LabelONTNennspannung.Content = InstromKernel.Anwendung.Translate("Nennspannung (niederspannungsseitig)")
        Me.LabelONTNennleistung.Content = InstromKernel.Anwendung.Translate("Nennleistung")
        Me.LabelONTRelKurzschlussspannung.Content = InstromKernel.Anwendung.Translate("relative Kurzschlussspannung")
        Me.LabelONTKupferverluste.Content = InstromKernel.Anwendung.Translate("Kurzschlussverluste")
        Me.LabelONTAnzahl.Content = InstromKernel.Anwendung.Translate("Anzahl")
        Me.LabelTTWiderstand.Content = InstromKernel.Anwendung.Translate("Ohmscher Widerstand")

        Me.GroupBoxVorgelagertesNetz.Header = InstromKernel.Anwendung.Translate("vorgelagertes Netz")
        Me.GroupBoxOrtsnetztrafo.Header = InstromKernel.Anwendung.Translate("Ortsnetztrafo")
        Me.GroupBoxWiderstand.Header = InstromKernel.Anwendung.Translate("Erder")


        ' The upper limit of the nominal-voltage field depends on the model: 440 when
        ' IstGewerbebau is False, otherwise 10000.
        If _netz.IstGewerbebau = False Then
            Me.PhyUpDownNennspannung2.Maximum = 440
        Else
            Me.PhyUpDownNennspannung2.Maximum = 10000
        End If

        ' This is the first Update that can run, because IsLoaded is now true.
        Update()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        ' Edits have already been written into _netz by the value handlers. The dialog result only
        ' tells the caller which button closed the window.
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        Me.DialogResult = True
        Me.Close()
    End Sub

#End Region ' Windows-Ereignisse

#Region "Slider"

    ''' <summary>
    ''' Update also sets the slider, so the InitValue check keeps that assignment from triggering a
    ''' recalculation.
    ''' </summary>
    Private Sub SliderDifferenz_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        If InitValue = False Then
            ' The NaN argument is ignored. The Nennspannung2 handler rereads Un from its field and
            ' recomputes Ub with the new slider percentage.
            PhyUpDownNennspannung2_ValueChanged(Double.NaN)
        End If
    End Sub

#End Region ' Slider

#Region "Button-Ereignisse"

    Private Sub ButtonGleichsetzen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonGleichsetzen.Click
        ' The order matters. Zeroing the slider first makes the Ub handler below divide by (1+0),
        ' so Un becomes exactly the Ub value.
        SliderDifferenz.Value = 0
        ' Setting the operating-voltage field raises its handler, which stores Un = Ub = this
        ' value in the model.
        PhyUpDownBetriebsspannung2.Value = PhyUpDownNennspannung2.Value
    End Sub

    Private Sub ButtonAuswahl_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAuswahl.Click
        Dim dlg As New dlgTrafoAuswahl
        dlg.Owner = Me
        ' ShowDialog returns a nullable Boolean. A result of Nothing or False leaves the
        ' transformer fields untouched.
        If dlg.ShowDialog() Then
            With dlg.Trafo
                ' The selected transformer's rating and losses are scaled by 1000, as in Update.
                ' Their handlers then store them divided by 1000. Transformer voltage and count
                ' are not changed by this selection.
                PhyUpDownONTNennleistung.Value = .Sr_kVA * 1000
                NumUpDownONTRelKurzschlussspannung.Value = .uk_proz
                PhyUpDownONTKupferverluste.Value = .PCu_kW * 1000
            End With
        End If
    End Sub

#End Region ' Button-Ereignisse

#Region "RadioButton-Ereignisse"

    Private Sub RadioButtonTN_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Each panel is checked for Nothing, so this handler can run before those elements are
        ' available.
        If Me.StackPanelTTSystem IsNot Nothing Then Me.StackPanelTTSystem.Visibility = Visibility.Collapsed
        If Me.StackPanelEinspeisung IsNot Nothing Then Me.StackPanelEinspeisung.Visibility = Visibility.Visible

        ' Panel visibility is updated even without a model. The system string is stored only when
        ' both objects are set.
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing Then
            If _netz.Param_EinspeisungTyp = "NS" Then
                If Me.StackPanelNiederspannung IsNot Nothing Then Me.StackPanelNiederspannung.Visibility = Visibility.Visible
                If Me.StackPanelMittelspannung IsNot Nothing Then Me.StackPanelMittelspannung.Visibility = Visibility.Collapsed
            Else
                If Me.StackPanelNiederspannung IsNot Nothing Then Me.StackPanelNiederspannung.Visibility = Visibility.Collapsed
                If Me.StackPanelMittelspannung IsNot Nothing Then Me.StackPanelMittelspannung.Visibility = Visibility.Visible
            End If

            ' Unlike the value handlers, this write has no InitValue check, so it also runs when
            ' Update ticks the radio button.
            _netz.Param_NetzSystem = "TN"
        End If
    End Sub

    Private Sub RadioButtonTT_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.StackPanelTTSystem IsNot Nothing Then Me.StackPanelTTSystem.Visibility = Visibility.Visible
        If Me.StackPanelEinspeisung IsNot Nothing Then Me.StackPanelEinspeisung.Visibility = Visibility.Collapsed
        ' In the TT system both supply-type panels are hidden, whatever the stored supply type.
        If Me.StackPanelNiederspannung IsNot Nothing Then Me.StackPanelNiederspannung.Visibility = Visibility.Collapsed
        If Me.StackPanelMittelspannung IsNot Nothing Then Me.StackPanelMittelspannung.Visibility = Visibility.Collapsed

        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing Then
            _netz.Param_NetzSystem = "TT"
        End If
    End Sub

    Private Sub RadioButtonNiederspannungsnetz_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.StackPanelNiederspannung IsNot Nothing Then Me.StackPanelNiederspannung.Visibility = Visibility.Visible
        If Me.StackPanelMittelspannung IsNot Nothing Then Me.StackPanelMittelspannung.Visibility = Visibility.Collapsed

        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing Then
            ' The model stores "NS" for a low-voltage network. Update compares against this exact
            ' string.
            _netz.Param_EinspeisungTyp = "NS"
        End If
    End Sub

    Private Sub RadioButtonMittelspannungsnetz_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.StackPanelNiederspannung IsNot Nothing Then Me.StackPanelNiederspannung.Visibility = Visibility.Collapsed
        If Me.StackPanelMittelspannung IsNot Nothing Then Me.StackPanelMittelspannung.Visibility = Visibility.Visible

        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing Then
            ' The model stores "MS" here. Update treats every non-"NS" value as this option.
            _netz.Param_EinspeisungTyp = "MS"
        End If
    End Sub

#End Region ' RadioButton-Ereignisse

#Region "Wertänderungen"

    Private Sub NumUpDownZulaessigerSpannungsfall_ValueChanged(ByVal newValue As Double)
        ' The same guard pattern is used by every handler below: a model must be present and
        ' Update must not be running.
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            _netz.Param_U_zul = Double.Parse(Me.NumUpDownZulaessigerSpannungsfall.Value)
        End If
    End Sub

    Private Sub PhyUpDownEinpoligerKurzschlussstrom_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            ' Reverses the factor of 1000 applied in Update, so entering 10000 in the field stores
            ' 10 in the model.
            _netz.Param_Netz_IKQ = Double.Parse(Me.PhyUpDownEinpoligerKurzschlussstrom.Value) / 1000
        End If
    End Sub

    Private Sub NumUpDownVGNVerhaeltnisRX_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            _netz.Param_Netz_RX = Double.Parse(Me.NumUpDownVGNVerhaeltnisRX.Value)
        End If
    End Sub

    Private Sub PhyUpDownKurzschlussleistung_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            ' Divides by one million to undo the scaling in Update.
            _netz.Param_Netz_SKQ = Double.Parse(Me.PhyUpDownKurzschlussleistung.Value) / 1000000
        End If
    End Sub

    Private Sub PhyUpDownONTNennspannung_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            _netz.Param_Trafo_Ur = Double.Parse(Me.PhyUpDownONTNennspannung.Value)
        End If
    End Sub

    Private Sub PhyUpDownONTNennleistung_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            _netz.Param_Trafo_Sr = Double.Parse(Me.PhyUpDownONTNennleistung.Value) / 1000
        End If
    End Sub

    Private Sub NumUpDownONTRelKurzschlussspannung_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            _netz.Param_Trafo_Uk = Double.Parse(Me.NumUpDownONTRelKurzschlussspannung.Value)
        End If
    End Sub

    Private Sub NumUpDownONTAnzahl_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            ' The count is rounded by CInt, which uses banker's rounding: 2.5 becomes 2 and 3.5
            ' becomes 4.
            _netz.Param_Trafo_Anzahl = CInt(Double.Parse(Me.NumUpDownONTAnzahl.Value))
        End If
    End Sub

    Private Sub PhyUpDownONTKupferverluste_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            _netz.Param_Trafo_Pk = Double.Parse(Me.PhyUpDownONTKupferverluste.Value) / 1000
        End If
    End Sub

    Private Sub PhyUpDownWiderstand_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            _netz.Param_TT_RA = Double.Parse(Me.PhyUpDownWiderstand.Value)
        End If
    End Sub

    Private Sub PhyUpDownNennspannung1_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            ' The first nominal-voltage field is multiplied by the square root of 3 and rounded to
            ' one decimal place. For example, 230 gives 398.4. Update refills this field from
            ' Param_Un0, not from this product.
            _netz.Param_Un = Math.Round(Double.Parse(Me.PhyUpDownNennspannung1.Value) * Math.Sqrt(3), 1)
            ' Ub keeps the slider's percentage above Un. With the slider at 5, Un 398.4 gives Ub
            ' 418.32.
            _netz.Param_Ub = _netz.Param_Un * (1 + Me.SliderDifferenz.Value / 100)
            ' Re-reads every field from the model so that the linked voltage fields and the slider
            ' show the new values. InitValue stops this from recursing.
            Update()
        End If
    End Sub

    Private Sub PhyUpDownNennspannung2_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            _netz.Param_Un = Double.Parse(Me.PhyUpDownNennspannung2.Value)
            ' Reached both from direct edits and from slider changes. In each case Un is taken
            ' from the field and Ub follows from the percentage.
            _netz.Param_Ub = _netz.Param_Un * (1 + Me.SliderDifferenz.Value / 100)
            Update()
        End If
    End Sub

    Private Sub PhyUpDownBetriebsspannung1_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            ' The first operating-voltage field is converted the same way: 240 gives 415.7.
            Dim ub As Double = Math.Round(Double.Parse(Me.PhyUpDownBetriebsspannung1.Value) * Math.Sqrt(3), 1)
            ' Un is derived backwards from Ub with the current slider percentage. With the slider
            ' at 5, 415.7 gives about 395.9.
            _netz.Param_Un = ub / (1 + Me.SliderDifferenz.Value / 100)
            _netz.Param_Ub = ub
            Update()
        End If
    End Sub

    Private Sub PhyUpDownBetriebsspannung2_ValueChanged(ByVal newValue As Double)
        If _netz IsNot Nothing AndAlso _netzeinspeisung IsNot Nothing And InitValue = False Then
            Dim ub As Double = Double.Parse(Me.PhyUpDownBetriebsspannung2.Value)
            ' With the slider at 0 (after Gleichsetzen), Un equals Ub exactly.
            _netz.Param_Un = ub / (1 + Me.SliderDifferenz.Value / 100)
            _netz.Param_Ub = ub
            Update()
        End If
    End Sub

#End Region ' Wertänderungen

End Class
