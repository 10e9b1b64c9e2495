/*
 * Computes either the permissible current for a chosen cross-section or the smallest cross-section
 * for a preset current, both from one shared BerechnungsDaten object. On load, Initialize fills
 * the independent combos and selects the stored values; Compute then refills the dependent combos,
 * copies their selections into the data, runs the calculation for the active mode and refreshes
 * the result and three tables. Each change handler writes its input into berechnungsDaten and
 * calls Compute again. Compute detaches all handlers while it changes selections and reattaches
 * them at the end, so its own changes don't start further recomputes.
 */
namespace Strombelastbarkeit
{
    using Strombelastbarkeit.Controls;
    using Strombelastbarkeit.Daten;
    using InstromKernel;
    using Kabel;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using SyviNor;
    using WPFControls;

    public partial class StrombelastbarkeitWindow : Window
    {
        public const int BELASTETE_ADERN_2 = 2;
        public const int BELASTETE_ADERN_3 = 3;
        public const int HAEUFUNG_KEINE = 0;

        /// <summary>
        /// Chooses what Compute calculates: Betriebsstrom runs UpdateErgebnisStrom, any other value
        /// runs UpdateErgebnisQuerschnitt; only the two mode radio button handlers set it.
        /// </summary>
        private BerechnungsModus modus;

        /// <summary>
        /// Read by RefreshControlLabels: true gives only a back button, false gives cancel plus a
        /// visible accept button.
        /// </summary>
        private bool integratedStandalone = true;
        /// <summary>
        /// Used when the constructor gets no data; Initialize selects combo entries by these IDs,
        /// so an ID missing from its reference list leaves that combo without a selection.
        /// </summary>
        private BerechnungsDaten berechnungsDaten = new BerechnungsDaten(enmVDE_298.VDE3) { AnzahlParalelleLeiter = 1, AnzahlStromkreise = 1, BetriebsartID = 3, AnordnungID = 0, Querschnitt = 6, StromVorgabe = 20, Umgebungstemperatur = 30, RefVAID = "A", LeitungsbauartID = "H07V-U" };

        /// <summary>
        /// These two keep each mode's own input across mode switches: the cross-section last used
        /// for the current calculation and the current last preset for the cross-section search;
        /// NaN means no value has been saved yet, so the restore is skipped.
        /// </summary>
        private double letzterQuerschnitt = double.NaN;
        private double letzterStrom = double.NaN;
        /// <summary>
        /// Numeric form of the cross-sections allowed for the selected cable type, refreshed by
        /// each Compute and handed to the three tables.
        /// </summary>
        List<double> querschnitte;

        /// <summary>
        /// Returns the field itself, so a caller reads the inputs and results as they stand when
        /// the window closes.
        /// </summary>
        public BerechnungsDaten Berechnungsdaten
        {
            get { return berechnungsDaten; }
        }

        public StrombelastbarkeitWindow()
        {
            InitializeComponent();
        }

        /// <summary>
        /// A null argument keeps the field's default data; otherwise the caller's object is used
        /// directly, so the window's edits appear in it.
        /// </summary>
        public StrombelastbarkeitWindow(bool integratedStandalone, BerechnungsDaten initBerechnungsDaten = null): this()
        {
            this.integratedStandalone = integratedStandalone;
            if (initBerechnungsDaten != null)
            {
                this.berechnungsDaten = initBerechnungsDaten;
            }
        }

        /// <summary>
        /// Fills the combos whose lists don't depend on other selections and selects entries by the
        /// stored IDs, with FirstOrDefault leaving no selection when an ID is absent. The handlers
        /// from BindEventHandler aren't attached yet, so these selections start no recompute.
        /// </summary>
        private void Initialize()
        {
            RefreshControlLabels();

            this.UmgTempCombo.ItemsSource = DatenManager.Instance.GetUmgebungstemperaturen();
            // The temperature list holds strings, so the number is matched through ToString, e.g.
            // 30 selects "30".
            this.UmgTempCombo.SelectedValue = this.berechnungsDaten.Umgebungstemperatur.ToString();

            this.VerlegeartComboBox.ItemsSource = KabelReferenz.RefVerlegearten(this.Berechnungsdaten.VDE_298);
            this.VerlegeartComboBox.SelectedItem = VerlegeartComboBox.Items.Cast<RefVerlegeart>().Where(o => o.ID == this.berechnungsDaten.RefVAID).FirstOrDefault();

            this.cbBetriebsart.ItemsSource = KabelReferenz.Betriebsarten;
            this.cbBetriebsart.SelectedItem = this.cbBetriebsart.Items.Cast<Betriebsart>().Where(o => o.ID == this.berechnungsDaten.BetriebsartID).FirstOrDefault();

            this.cbTypkennzeichen.ItemsSource = KabelReferenz.Leitungsbauarten;
            this.cbTypkennzeichen.SelectedItem = this.cbTypkennzeichen.Items.Cast<LeitungsBauart>().Where(o => o.ID == this.berechnungsDaten.LeitungsbauartID).FirstOrDefault();


            // Setting IsChecked raises Checked but not Click, so RadioButtonVDE_Click doesn't run
            // here.
            if (this.berechnungsDaten.VDE_298 == enmVDE_298.VDE3)
            {
                RadioButtonVDE3.IsChecked = true;
            }
            else
            {
                RadioButtonVDE4.IsChecked = true;
            }
        }

        /// <summary>
        /// Attaches every recomputing handler; each call must follow an UnbindEventHandler,
        /// otherwise a handler would be attached twice and run twice per change.
        /// </summary>
        private void BindEventHandler()
        {
            try
            {
                this.BestimmungBetriebsstromRadioButton.Checked += BestimmungBetriebsstromRadioButton_Checked;
                this.BestimmungQuerschnittRadioButton.Checked += BestimmungQuerschnittRadioButton_Checked;
                this.QuerschnitteComboBox.SelectionChanged += QuerschnitteComboBox_SelectionChanged;
                this.cbAnzahlStromkreise.SelectionChanged += cbAnzahlStromkreise_SelectionChanged;
                this.UmgTempCombo.SelectionChanged += this.UmgebungstemperaturComboBox_SelectionChanged;
                this.VerlegeartComboBox.SelectionChanged += this.VerlegeartComboBox_SelectionChanged;
                this.RadioButtonVDE3.Click += this.RadioButtonVDE_Click;
                this.RadioButtonVDE4.Click += this.RadioButtonVDE_Click;
                this.StromPhyUpDown.ValueChanged += StromPhyUpDown_ValueChanged;
                this.AnordnungComboBox.SelectionChanged += AnordnungComboBox_SelectionChanged;
                this.cbTypkennzeichen.SelectionChanged += cbTypkennzeichen_SelectionChanged;
                this.cbBetriebsart.SelectionChanged += cbBetriebsart_SelectionChanged;
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Removing a handler that isn't attached has no effect in .NET, so Compute can call this
        /// before the first bind.
        /// </summary>
        private void UnbindEventHandler()
        {
            try
            {
                this.BestimmungBetriebsstromRadioButton.Checked -= BestimmungBetriebsstromRadioButton_Checked;
                this.BestimmungQuerschnittRadioButton.Checked -= BestimmungQuerschnittRadioButton_Checked;
                this.QuerschnitteComboBox.SelectionChanged -= QuerschnitteComboBox_SelectionChanged;
                this.cbAnzahlStromkreise.SelectionChanged -= cbAnzahlStromkreise_SelectionChanged;
                this.UmgTempCombo.SelectionChanged -= UmgebungstemperaturComboBox_SelectionChanged;
                this.VerlegeartComboBox.SelectionChanged -= VerlegeartComboBox_SelectionChanged;
                this.RadioButtonVDE3.Click -= RadioButtonVDE_Click;
                this.RadioButtonVDE4.Click -= RadioButtonVDE_Click;
                this.StromPhyUpDown.ValueChanged -= StromPhyUpDown_ValueChanged;
                this.AnordnungComboBox.SelectionChanged -= AnordnungComboBox_SelectionChanged;
                this.cbTypkennzeichen.SelectionChanged -= cbTypkennzeichen_SelectionChanged;
                this.cbBetriebsart.SelectionChanged -= cbBetriebsart_SelectionChanged;
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Sets all translated captions; integratedStandalone decides which close buttons are
        /// offered.
        /// </summary>
        private void RefreshControlLabels()
        {
            Title = Anwendung.ApplicationName + " " + Anwendung.Translate("Strombelastbarkeit");
            if (this.integratedStandalone)
            {
                this.BeendenButton.Content = Anwendung.Translate("Zurück");
            }
            else
            {
                this.BeendenButton.Content = Anwendung.Translate("Abbrechen");
                this.UebernhemenButton.Content = Anwendung.Translate("Übernehmen");
                this.UebernhemenButton.Visibility = Visibility.Visible;
            }



            BestimmungGroupBox.Header = Anwendung.Translate("Bestimmung");
            BestimmungBetriebsstromRadioButton.Content = Anwendung.Translate("der zulässigen Belastbarkeit");
            BestimmungQuerschnittRadioButton.Content = Anwendung.Translate("des benötigten Querschnittes");
            TabellenGroup.Header = Anwendung.Translate("Tabellenansichten bezogen auf den Querschnitt");
            ReferenzwertGroupBox.Header = Anwendung.Translate("zulässige Belastbarkeit für");
            SpezifikationGroupBox.Header = Anwendung.Translate("Spezifikationen");
            VerlegeartGroupBox.Header = Anwendung.Translate("Referenz-Verlegeart");
            AnordnungGroupBox.Header = Anwendung.Translate("Kabelanordnung");
            lblAnzahlStromkreise.Content = Anwendung.Translate("Anzahl Stromkreise") + ":";
            VerlegeartTabItem.Header = Anwendung.Translate("Referenz-Verlegeart");
            TemperaturTabItem.Header = Anwendung.Translate("Temperatur");
            HaeufungTabItem.Header = Anwendung.Translate("Häufung");
            UmgTempGroupBox.Header = Anwendung.Translate("Umgebungstemperatur");
            lblTypkennzeichen.Content = Anwendung.Translate("Typkennzeichen") + ":";
            lblBetriebsart.Content = Anwendung.Translate("Betriebsart") + ":";
            lblLeitungsart.Content = Anwendung.Translate("Leiterart") + ":";
            lblZulTemp.Content = Anwendung.Translate("zul. Leitertemperatur") + ":";
            BauartAuswahlButton.Content = Anwendung.Translate("Auswahl") + "...";
        }

        /// <summary>
        /// Rebuilds the arrangement list for the selected installation method, keeping the previous
        /// arrangement ID selected if it is still offered, else the first entry. Each item's Tag
        /// carries its Anordnung, which Compute and fillStromkreiseCombo read back. Only the first
        /// line of a multi-line explanation is shown; the tooltip prefixes it with the ID.
        /// </summary>
        private void fillAnordnungenCombo()
        {

            // -1 marks that nothing was selected before the refill.
            int idOld = -1;
            if (AnordnungComboBox.SelectedIndex != -1) idOld = ((Anordnung)((ComboBoxItem)AnordnungComboBox.SelectedItem).Tag).ID;

            AnordnungComboBox.Items.Clear();

            foreach (Anordnung o in DatenManager.Instance.KabelDB.GetAnordnungen(berechnungsDaten.RefVAID))
            {
                string erlaeuterung = o.Erlaeuterung;
                if (erlaeuterung.Contains("\n"))
                {
                    erlaeuterung = erlaeuterung.Substring(0, erlaeuterung.IndexOf("\n")).Trim();
                }

                AnordnungComboBox.Items.Add(new ComboBoxItem
                {
                    Content = erlaeuterung,
                    ToolTip = o.ID + ":" + erlaeuterung,
                    Tag = o
                });
            }


            // An empty list leaves the selection null, which fillStromkreiseCombo handles by
            // emptying and disabling the circuit combo.
            if (idOld != -1)
            {
                AnordnungComboBox.SelectedItem = AnordnungComboBox.Items.Cast<ComboBoxItem>().Where(o => ((Anordnung)o.Tag).ID == idOld).FirstOrDefault();
                if (AnordnungComboBox.SelectedItem == null && AnordnungComboBox.Items.Count > 0) { AnordnungComboBox.SelectedIndex = 0; } // Selektiertes Element existiert nicht mehr. Das erste in der Liste auswählen.
            }
            else if (AnordnungComboBox.Items.Count > 0) AnordnungComboBox.SelectedIndex = 0;
        }

        /// <summary>
        /// Reloads the circuit counts allowed for the selected arrangement, so it must run after
        /// fillAnordnungenCombo. It keeps the previous count if still offered, otherwise the first
        /// one.
        /// </summary>
        private void fillStromkreiseCombo()
        {
            if (AnordnungComboBox.SelectedItem == null)
            {

                cbAnzahlStromkreise.ItemsSource = null;
                cbAnzahlStromkreise.IsEnabled = false;
                return;
            }

            int anordnungID = ((Anordnung)((ComboBoxItem)AnordnungComboBox.SelectedItem).Tag).ID;
            int value = -1;
            // The cast requires the list items to be int values.
            if (cbAnzahlStromkreise.SelectedIndex != -1) value = (int)cbAnzahlStromkreise.SelectedValue;


            cbAnzahlStromkreise.ItemsSource = DatenManager.Instance.KabelDB.GetAnzahlStromkreise(anordnungID);
            cbAnzahlStromkreise.IsEnabled = true;

            if (value != -1)
            {
                cbAnzahlStromkreise.SelectedValue = value;
                if (cbAnzahlStromkreise.SelectedItem == null && cbAnzahlStromkreise.Items.Count > 0) { cbAnzahlStromkreise.SelectedIndex = 0; } // Selektiertes Element existiert nicht mehr. Das erste in der Liste auswählen.
            }
            else if (cbAnzahlStromkreise.Items.Count > 0) cbAnzahlStromkreise.SelectedIndex = 0;
        }

        /// <summary>
        /// Loads the cross-sections allowed for the cable type as strings and keeps the old
        /// selection only when the new list contains the same text, else the first entry. It
        /// returns the same values parsed to doubles, in list order, for the tables.
        /// </summary>
        private List<double> fillQuerschnittCombo()
        {
            string oldSelected = null;
            if (QuerschnitteComboBox.SelectedItem != null) oldSelected = (string)QuerschnitteComboBox.SelectedValue;

            List<string> querschnitte = DatenManager.Instance.KabelDB.GetZulaessigeQuerschnitte(berechnungsDaten.LeitungsbauartID);
            QuerschnitteComboBox.ItemsSource = querschnitte;

            if (oldSelected != null && querschnitte.Contains(oldSelected))
            {
                QuerschnitteComboBox.SelectedValue = oldSelected;
            }
            else if (QuerschnitteComboBox.Items.Count > 0)
                QuerschnitteComboBox.SelectedIndex = 0;

            List<double> res = new List<double>();
            // double.Parse uses the current culture to read each entry.
            foreach (var q in querschnitte) { res.Add(double.Parse(q)); }
            return res;

        }

        /// <summary>
        /// Order matters: arrangements first, then circuit counts that depend on the chosen
        /// arrangement, then cross-sections; only then are the selections copied into the data and
        /// the mode's calculation run. All of this runs with handlers detached, and the last step
        /// reattaches them.
        /// </summary>
        private void Compute()
        {
            this.UnbindEventHandler();
            this.fillAnordnungenCombo();
            this.fillStromkreiseCombo();
            this.querschnitte = this.fillQuerschnittCombo();
            // Betriebsart festlegen
            if (berechnungsDaten.Leitungsbauart.NotwendigeBetriebsart != null)
            {
                // A cable type that demands one operation mode forces that selection and locks the
                // combo; First throws if that mode isn't in the list.
                Betriebsart notwendigeBetriebsart = berechnungsDaten.Leitungsbauart.NotwendigeBetriebsart;
                cbBetriebsart.SelectedItem = cbBetriebsart.Items.Cast<Betriebsart>().Where(o => o.ID == notwendigeBetriebsart.ID).First();
                cbBetriebsart.IsEnabled = false;
            }
            else cbBetriebsart.IsEnabled = true;


            // Copied after the fills, so the data matches what the combos show, including any
            // fallback to a first entry.
            berechnungsDaten.AnordnungID = ((Anordnung)((ComboBoxItem)AnordnungComboBox.SelectedItem).Tag).ID;
            berechnungsDaten.Querschnitt = double.Parse((string)QuerschnitteComboBox.SelectedValue);
            berechnungsDaten.AnzahlStromkreise = (int)cbAnzahlStromkreise.SelectedValue;
            berechnungsDaten.Betriebsart = (Betriebsart)cbBetriebsart.SelectedValue;


            if (this.modus == BerechnungsModus.Betriebsstrom)
            {
                this.UpdateErgebnisStrom();
            }
            else
            {
                this.UpdateErgebnisQuerschnitt();
            }

            this.txtLeitungsart.Text = berechnungsDaten.Leitungsart.Bezeichnung;
            this.txtZulTemp.Text = berechnungsDaten.IsoMaterial.LeitungstemperaturZulaessig.ToString() + " °C";

            this.RefVATable.UpdateTabelle(this.berechnungsDaten, this.querschnitte);
            this.TemperaturTable.UpdateTabelle(this.berechnungsDaten, this.querschnitte);
            this.StromkreisAnzahlTable.UpdateTabelle(this.berechnungsDaten, this.querschnitte);

            // With at most one circuit the arrangement combo is locked and reset to its first
            // entry; handlers are still detached, so this starts no nested Compute.
            if (this.berechnungsDaten.AnzahlStromkreise <= 1)
            {
                this.AnordnungComboBox.IsEnabled = false;
                if (this.AnordnungComboBox.HasItems) this.AnordnungComboBox.SelectedIndex = 0;
            }
            else this.AnordnungComboBox.IsEnabled = true;

            this.BindEventHandler();
        }

        /// <summary>
        /// Current mode: Rechner computes the permissible current from the data. The factor check
        /// comes first, so a NaN grouping or temperature factor on the data shows the standard
        /// message even if a current came back; otherwise a NaN current shows the selection
        /// message, and any other value is displayed.
        /// </summary>
        public void UpdateErgebnisStrom()
        {

            this.berechnungsDaten.StromBerechnet = Rechner.GetStrombelastbarkeit(berechnungsDaten);
            // The computed current becomes the preset, so switching to cross-section mode starts
            // from the current just found. For example, 6 mm² giving 41 A turns into a 41 A input.
            // A NaN result keeps the previous preset.
            if (!double.IsNaN(this.berechnungsDaten.StromBerechnet)) this.berechnungsDaten.StromVorgabe = this.berechnungsDaten.StromBerechnet;
            if (double.IsNaN(berechnungsDaten.Faktor_Haeuf) || double.IsNaN(berechnungsDaten.Faktor_Temp))
            {
                setErgebnis_Fehler(Anwendung.Translate("Gemäß VDE0298-4 nicht zulässig!"));
            }
            else
            {
                if (double.IsNaN(berechnungsDaten.StromBerechnet))
                {
                    setErgebnis_Fehler(Anwendung.Translate("Auswahl nicht zulässig!"));
                }
                else setErgebnis_Wert(this.berechnungsDaten.StromBerechnet);
            }



        }

        /// <summary>
        /// Cross-section mode: both factors are stored on the data object before the minimum
        /// cross-section lookup receives it. The result replaces Querschnitt; a NaN shows the
        /// no-cable message and is overwritten from the hidden cross-section combo on the next
        /// Compute.
        /// </summary>
        private void UpdateErgebnisQuerschnitt()
        {
            this.berechnungsDaten.Faktor_Temp = DatenManager.Instance.GetTempFaktor(this.berechnungsDaten);
            this.berechnungsDaten.Faktor_Haeuf = DatenManager.Instance.GetHaufFaktor(this.berechnungsDaten);
            this.berechnungsDaten.Querschnitt = DatenManager.Instance.GetMinQuerschnittFromBelastung(this.berechnungsDaten);


            if (double.IsNaN(berechnungsDaten.Querschnitt))
            {
                setErgebnis_Fehler(Anwendung.Translate("Hierfür ist kein Kabel hinterlegt."));
            }
            else setErgebnis_Wert(berechnungsDaten.Querschnitt);
        }

        /// <summary>
        /// The message replaces the value display; only one of the two is visible at a time.
        /// </summary>
        public void setErgebnis_Fehler(string msg)
        {
            mwErgebnis.Visibility = Visibility.Hidden;
            tbErgebnisFehler.Visibility = Visibility.Visible;
            tbErgebnisFehler.Text = msg;
        }


        /// <summary>
        /// The unit of the shown value comes from the mode handlers: A in current mode, mm with
        /// power 2 in cross-section mode.
        /// </summary>
        public void setErgebnis_Wert(double val)
        {
            tbErgebnisFehler.Visibility = Visibility.Hidden;
            mwErgebnis.Visibility = Visibility.Visible;

            mwErgebnis.Value = val;


        }

        /// <summary>
        /// Only the command parameter "Accept" sets DialogResult to true; any other close leaves a
        /// ShowDialog caller without a true result.
        /// </summary>
        private void CloseCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (e.Parameter != null && e.Parameter.ToString().Equals("Accept"))
            {
                this.DialogResult = true;
            }
            this.Close();
        }


        /// <summary>
        /// Initialize must run first so Compute finds the stored selections; Compute then attaches
        /// the handlers for the first time.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            this.Initialize();
            this.Compute();
        }


        /// <summary>
        /// Switches to current mode: saves the preset current for a later switch back, restores
        /// this mode's last cross-section, and shows the cross-section combo instead of the current
        /// input.
        /// </summary>
        private void BestimmungBetriebsstromRadioButton_Checked(object sender, RoutedEventArgs e)
        {

            this.letzterStrom = this.berechnungsDaten.StromVorgabe;
            if (!double.IsNaN(this.letzterQuerschnitt)) this.berechnungsDaten.Querschnitt = this.letzterQuerschnitt;

            this.modus = BerechnungsModus.Betriebsstrom;

            this.ReferenzwertGroupBox.Header = Anwendung.Translate("zulässige Belastbarkeit für");
            this.ErgebnisGroupBox.Header = Anwendung.Translate("Ergebnis");

            this.StromPhyUpDown.Visibility = Visibility.Hidden;
            this.QuerschnitteComboBox.Visibility = Visibility.Visible;

            this.StromPhyUpDown.Focusable = false;
            this.QuerschnitteComboBox.Focusable = true;

            this.mwlQuerschnitt.K1 = "S";
            this.mwlQuerschnitt.MasterUnit = "mm²";


            this.mwErgebnis.K1 = "I";
            this.mwErgebnis.K2 = "Z";
            this.mwErgebnis.MasterUnit = "A";
            this.mwErgebnis.Power = 1;

            string selected = null;
            foreach (string o in QuerschnitteComboBox.Items)
            {
                // Picks the entry numerically equal to the cross-section within 0.00001, so a
                // value of 6.0 matches the entry "6"; with no match the first entry is used.
                // Handlers are attached here, so a changed selection can already run Compute.
                if (clsMathe.DoubleEqual(double.Parse(o), berechnungsDaten.Querschnitt, 0.00001)) selected = o;
            }
            if (selected != null)
            {
                QuerschnitteComboBox.SelectedItem = selected;
            }
            else if (QuerschnitteComboBox.Items.Count > 0) QuerschnitteComboBox.SelectedIndex = 0;

            this.Compute();
        }


        /// <summary>
        /// Switches to cross-section mode, mirroring the other mode switch: saves the current
        /// cross-section, restores the last preset current and shows the current input instead of
        /// the cross-section combo.
        /// </summary>
        private void BestimmungQuerschnittRadioButton_Checked(object sender, RoutedEventArgs e)
        {
            this.letzterQuerschnitt = this.berechnungsDaten.Querschnitt;
            if (!double.IsNaN(this.letzterStrom)) this.berechnungsDaten.StromVorgabe = this.letzterStrom;

            this.modus = BerechnungsModus.Querschnitt;


            this.ReferenzwertGroupBox.Header = Anwendung.Translate("benötigter Querschnitt für");

            this.StromPhyUpDown.Visibility = Visibility.Visible;
            this.QuerschnitteComboBox.Visibility = Visibility.Hidden;

            this.StromPhyUpDown.Focusable = true;
            this.QuerschnitteComboBox.Focusable = false;

            this.mwlQuerschnitt.K1 = "I";
            this.mwlQuerschnitt.MasterUnit = "";

            this.mwErgebnis.K1 = "A";
            this.mwErgebnis.K2 = "";
            this.mwErgebnis.MasterUnit = "mm";
            this.mwErgebnis.Power = 2;

            // Strom eintrag ohne eventHandl.
            this.UnbindEventHandler();
            // Without the unbind, setting the value would run StromPhyUpDown_ValueChanged and its
            // Compute before the Compute below.
            this.StromPhyUpDown.Value = this.berechnungsDaten.StromVorgabe;
            this.BindEventHandler();

            this.Compute();
        }

        private void UmgebungstemperaturComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The combo holds strings, so the selection is parsed to the numeric temperature.
            this.berechnungsDaten.Umgebungstemperatur = double.Parse((string)this.UmgTempCombo.SelectedValue);
            this.Compute();
        }

        /// <summary>
        /// A new installation method also resets the ambient temperature to its reference
        /// temperature. Selecting that value in the temperature combo fires its handler while
        /// handlers are attached, so Compute can run there as well as below.
        /// </summary>
        private void VerlegeartComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            this.berechnungsDaten.RefVA = (RefVerlegeart)this.VerlegeartComboBox.SelectedItem;

            this.berechnungsDaten.Umgebungstemperatur = this.berechnungsDaten.RefVA.Bezugstemperatur;
            this.UmgTempCombo.SelectedItem = this.berechnungsDaten.RefVA.Bezugstemperatur.ToString();

            this.Compute();
        }


        /// <summary>
        /// Changing the standard swaps the installation method list and then recomputes, so the
        /// result, the arrangements, the factors and all tables follow the new method.
        /// </summary>
        private void RadioButtonVDE_Click(object sender, RoutedEventArgs e)
        {
            // Read after the click, so it gives the newly chosen standard.
            if (RadioButtonVDE3.IsChecked.Value)
            {
                berechnungsDaten.VDE_298 = enmVDE_298.VDE3;
            }
            else
            {
                berechnungsDaten.VDE_298 = enmVDE_298.VDE4;
            }
            // Handlers stay detached while the list is replaced, because clearing ItemsSource sets
            // a null selection that the installation method handler would dereference.
            UnbindEventHandler();

            // The old ID is read before the list is replaced.
            var refVAID_old = ((RefVerlegeart)VerlegeartComboBox.SelectedItem).ID;
            VerlegeartComboBox.ItemsSource = null;
            VerlegeartComboBox.ItemsSource = KabelReferenz.RefVerlegearten(Berechnungsdaten.VDE_298);
            // The two lists use different IDs for the same method: "D" becomes "D_2003" for VDE4,
            // and "D_2003" or "Dx1,17" become "D" for VDE3; any other ID is kept.
            if (Berechnungsdaten.VDE_298 == enmVDE_298.VDE4)
            {
                if (refVAID_old == "D") refVAID_old = "D_2003";
            }
            else
            {
                if (refVAID_old == "D_2003") refVAID_old = "D"; else
                    if (refVAID_old == "Dx1,17") refVAID_old = "D";
            }
            // If the mapped ID isn't in the new list, both the selection and RefVA become null.
            VerlegeartComboBox.SelectedItem = VerlegeartComboBox.Items.Cast<RefVerlegeart>().Where(o => o.ID == refVAID_old).FirstOrDefault();
            berechnungsDaten.RefVA = (RefVerlegeart)VerlegeartComboBox.SelectedItem;

            BindEventHandler();
            Compute();
        }

        /// <summary>
        /// Stores the typed current and looks up the smallest fitting cross-section. Compute then
        /// copies the cross-section from its combo and, in cross-section mode, repeats the lookup
        /// with freshly computed factors.
        /// </summary>
        private void StromPhyUpDown_ValueChanged(double newValue)
        {
            berechnungsDaten.StromVorgabe = StromPhyUpDown.Value;
            berechnungsDaten.Querschnitt = DatenManager.Instance.GetMinQuerschnittFromBelastung(this.berechnungsDaten);
            Compute();
        }



        /// <summary>
        /// Opens the type picker with the current type. Only a confirmed dialog changes the combo,
        /// and its handler stores the type and recomputes.
        /// </summary>
        private void BauartAuswahlButton_Click(object sender, RoutedEventArgs e)
        {
            BauartAuswahlDialog d = new BauartAuswahlDialog(this.berechnungsDaten.Leitungsbauart);
            d.Owner = this;
            bool? res = d.ShowDialog();
            if (res.HasValue && res.Value)
            {
                this.cbTypkennzeichen.SelectedItem = d.Bauart;
            }
        }

        private void VerlegeartenInfoButton_Click(object sender, RoutedEventArgs e)
        {


            // Shows information on the selected installation method for the active standard;
            // nothing is read back.
            RefVAInfoDialog d = new RefVAInfoDialog(this.berechnungsDaten.RefVA, this.berechnungsDaten.VDE_298);
            d.Owner = this;
            d.ShowDialog();
        }


        private void HaeufungInfoButton_Click(object sender, RoutedEventArgs e)
        {
            // Shows arrangement information; nothing is read back.
            AnordnungInfoDialog d = new AnordnungInfoDialog();
            d.Owner = this;
            d.ShowDialog();
        }

        private void AnordnungComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Like the handlers below, this skips a null selection, which occurs while a list is
            // cleared or replaced; Compute reads the new selection itself.
            if (this.AnordnungComboBox.SelectedItem != null) this.Compute();
        }

        private void cbTypkennzeichen_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (this.cbTypkennzeichen.SelectedItem != null)
            {
                // The cable type is stored before Compute because Compute copies only arrangement,
                // cross-section, circuit count and operation mode from their combos.
                this.berechnungsDaten.Leitungsbauart = (LeitungsBauart)this.cbTypkennzeichen.SelectedValue;
                this.Compute();
            }
        }
        private void cbBetriebsart_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Compute copies the new operation mode into the data at its write-back step.
            if (this.cbBetriebsart.SelectedItem != null) this.Compute();
        }

        private void QuerschnitteComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // In current mode this new cross-section is the input; Compute copies it into the
            // data.
            if (this.QuerschnitteComboBox.SelectedItem != null) this.Compute();
        }
        private void cbAnzahlStromkreise_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The new count is copied by Compute, which also locks or unlocks the arrangement
            // combo depending on whether it is greater than one.
            if (this.cbAnzahlStromkreise.SelectedItem != null) this.Compute();
        }

        private void Window_SizeChanged(object sender, SizeChangedEventArgs e)
        {
        }
    }
}
