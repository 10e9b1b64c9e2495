/*
 * Lets the user pick one cable construction type from a grid that is narrowed by three filter
 * combo boxes for insulation, cable kind and conductor material. On load, fillComboBoxes fills
 * each combo from KabelReferenz with a leading "[Alle]" entry and preselects either the preset
 * type's values or that entry. Each combo selection change reruns fillGrid, which queries the
 * matching types and restores the earlier row. The caller reads the choice through Bauart after
 * the dialog closes, which yields a row only when the dialog was accepted.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Kabel;
using InstromKernel;

namespace Strombelastbarkeit.Controls
{
    /// <summary>
    /// Interaction logic for BauartAuswahlDialog.xaml
    /// </summary>
    public partial class BauartAuswahlDialog : Window
    {
        //Hier erfahren wir die gewählte Bauart zurück
        public LeitungsBauart Bauart
        {
            get 
            {
                // DialogResult is null while the window is open and false after cancelling, so
                // only an accepted dialog returns the selected row; the cast assumes the grid
                // holds LeitungsBauart items.
                if (this.DialogResult == true)
                    return (LeitungsBauart)this.KabelGrid.SelectedItem;
                else
                    return null;
            }
        }

        // Diese Bauart wollen
        private LeitungsBauart _presetBauart;

        /// <summary>
        /// The optional preset is only stored here; fillComboBoxes and fillGrid apply it once the
        /// window loads.
        /// </summary>
        public BauartAuswahlDialog(LeitungsBauart bauart = null)
        {
            InitializeComponent();

            _presetBauart = bauart;
        }

        private void fillComboBoxes()
        {
            cbIsolation.Items.Clear();
            // The "[Alle]" entry has a null Tag, which fillGrid passes on as a null filter to
            // get_Leitungsbauarten.
            cbIsolation.Items.Add(new ComboBoxItem() { Content = "[Alle]", Tag = null });

            foreach (var iso in KabelReferenz.IsoMaterialien)
            {
                cbIsolation.Items.Add(new ComboBoxItem() { Content = iso.Bezeichnung + ": " + iso.Erlaeuterung, Tag = iso });
            }

            cbLeitungsart.Items.Clear();
            cbLeitungsart.Items.Add(new ComboBoxItem() { Content = "[Alle]", Tag = null });

            foreach (var la in KabelReferenz.Leitungsarten)
            {
                cbLeitungsart.Items.Add(new ComboBoxItem() { Content = la.Bezeichnung, Tag = la , ToolTip=la.Erlaeuterung});
            }

            cbLeitermaterial.Items.Clear();
            cbLeitermaterial.Items.Add(new ComboBoxItem() { Content = "[Alle]", Tag = null });

            foreach (var lm in KabelReferenz.Leitermaterialien)
            {
                cbLeitermaterial.Items.Add(new ComboBoxItem() { Content = lm.Bezeichnung, Tag = lm });
            }

            //Voreinstellungen

            //nach Kabeltyp filtern
            if (_presetBauart != null)
            {
                // Matching compares IDs, so the preset's material is found even when it is a
                // different object with the same ID; with no match, FirstOrDefault leaves the
                // combo without a selection.
                cbIsolation.SelectedItem = cbIsolation.Items.Cast<ComboBoxItem>()
                                                            .Where(o => o.Tag != null && ((IsoMaterial)o.Tag).ID == _presetBauart.Isomaterial.ID).FirstOrDefault();
            }
            else
            {
                cbIsolation.SelectedIndex = 0;
            }

            if (_presetBauart != null)
            {
                cbLeitermaterial.SelectedItem = cbLeitermaterial.Items.Cast<ComboBoxItem>()
                                                                      .Where(o => o.Tag != null && ((Leitermaterial)o.Tag).ID == _presetBauart.Leitermaterial.ID).FirstOrDefault();
            }
            else
            {
                cbLeitermaterial.SelectedIndex = 0;
            }

            // Each combo assignment fires SelectionChanged and so calls fillGrid, which returns
            // early until all three combos have a selection; this third assignment is therefore
            // the first that can trigger a full query.
            if (_presetBauart != null)
            {
                cbLeitungsart.SelectedItem = cbLeitungsart.Items.Cast<ComboBoxItem>()
                                                                .Where(o => o.Tag != null && ((Leitungsart)o.Tag).ID == _presetBauart.Leitungsart.ID).FirstOrDefault();
            }
            else
            {
                cbLeitungsart.SelectedIndex = 0;
            }
        }

        private void fillGrid()
        {
            // Stops the early SelectionChanged calls made while fillComboBoxes is still setting
            // the combos, and any call while a preset ID matched no combo entry.
            if (cbIsolation.SelectedItem == null || cbLeitermaterial.SelectedItem == null || cbLeitungsart.SelectedItem == null)
                return;

            //Auswahl merken
            string oldSelID = null;
            // The current row is remembered by ID so it can be restored after ItemsSource is
            // replaced below.
            if (KabelGrid.SelectedIndex != -1)
            {
                oldSelID = ((LeitungsBauart)KabelGrid.SelectedItem).ID;
            }
            IsoMaterial isolation = (IsoMaterial)((ComboBoxItem)cbIsolation.SelectedItem).Tag;
            Leitungsart leitungsart = (Leitungsart)((ComboBoxItem)cbLeitungsart.SelectedItem).Tag;
            Leitermaterial leitermaterial = (Leitermaterial)((ComboBoxItem)cbLeitermaterial.SelectedItem).Tag;

            // The Betriebsart argument is always null; the cast on null fixes its type so the call
            // resolves to the intended overload.
            KabelGrid.ItemsSource = KabelReferenz.get_Leitungsbauarten(isolation, leitermaterial, leitungsart, (Betriebsart)null);

            // Restore order is the row the user had, then the preset, else the first row. The
            // preset is found only if the grid holds an item equal to it. For example, switching
            // to an insulation that excludes the selected ID falls back to row 0, and an empty
            // result leaves nothing selected.
            if (oldSelID != null)
            {
                KabelGrid.SelectedItem = KabelGrid.Items.Cast<LeitungsBauart>().Where(o => o.ID == oldSelID).FirstOrDefault();

                //wenn es das Alte nicht gibt, erstes Element vorbelegen
                if (KabelGrid.SelectedItem == null && KabelGrid.Items.Count > 0)
                    KabelGrid.SelectedIndex = 0;
            }
            else if (_presetBauart != null)
            {
                //bereits gesetzte Bauart selektieren

                KabelGrid.SelectedItem = _presetBauart; 

                //wenn es die gewünschte Bauart nicht gibt, erstes Element selektieren
                if (KabelGrid.SelectedItem == null && KabelGrid.Items.Count > 0)
                    KabelGrid.SelectedIndex = 0;            
            }
            else
            {
                //erstes Element vorbelegen
                if (KabelGrid.Items.Count > 0)
                    KabelGrid.SelectedIndex = 0;            
            }
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            this.Title = Anwendung.ApplicationName + " " + Anwendung.Translate("Auswahl der Bauart des Kabels/der Leitung");

            tbIsolation.Text = Anwendung.Translate("Isolation") + ":";
            tbLeitungsart.Text = Anwendung.Translate("Leitungsart") + ":";
            tbLeitermaterial.Text = Anwendung.Translate("Leitermaterial") + ":";

            UebernehmenButton.Content = Anwendung.Translate("Übernehmen");
            AbbrechenButton.Content = Anwendung.Translate("Abbrechen");

            fillComboBoxes();
            // Runs the query again after the combos are set; if the combo events already filled
            // the grid, the remembered ID keeps the current row.
            fillGrid();
        }


        /// <summary>
        /// Headers are set by column index, so the XAML must define these six columns in this
        /// order; only the voltage header is not translated.
        /// </summary>
        private void KabelGrid_Loaded(object sender, RoutedEventArgs e)
        {
            //Übersetzung
            KabelGrid.Columns[0].Header = Anwendung.Translate("Typkennzeichen");
            KabelGrid.Columns[1].Header = "U [V]";
            KabelGrid.Columns[2].Header = Anwendung.Translate("Erläuterung");
            KabelGrid.Columns[3].Header = Anwendung.Translate("Isolation");
            KabelGrid.Columns[4].Header = Anwendung.Translate("Leitungsart");
            KabelGrid.Columns[5].Header = Anwendung.Translate("Leitermaterial");
        }

        private void UebernehmenButton_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
        }

        private void AbbrechenButton_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
        }

        private void cbIsolation_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            fillGrid();
        }

        private void cbLeitungsart_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            fillGrid();
        }

        private void cbLeitermaterial_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            fillGrid();
        }

        private void KabelGrid_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {

        }

        /// <summary>
        /// A double click accepts only when a row is selected, so this route never closes the
        /// dialog with Bauart returning null.
        /// </summary>
        private void KabelGrid_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (KabelGrid.SelectedItem == null)
                return;

            this.DialogResult = true;
        }
    }
}
