using System;
using System.IO;
using System.Windows;
using System.Windows.Media.Imaging;
using InstromKernel;
using Kabel;

namespace Strombelastbarkeit.Controls
{
    /// <summary>
    /// Shows the description, both explanations and the picture of one reference installation
    /// method.
    /// </summary>
    public partial class RefVAInfoDialog : Window
    {
        private readonly RefVerlegeart refVA;
        private readonly enmVDE_298 vde;

        public RefVAInfoDialog(RefVerlegeart refVA, enmVDE_298 vde)
        {
            InitializeComponent();
            this.refVA = refVA;
            this.vde = vde;
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            this.Title = Anwendung.ApplicationName + " " + Anwendung.Translate("Referenz-Verlegeart") + " (" + (vde == enmVDE_298.VDE_2013_06 ? "VDE 0298-4:2013-06" : "VDE 0298-4:2003-08") + ")";
            CloseButton.Content = Anwendung.Translate("Zurück");
            if (refVA == null) return;

            GroupBox.Header = refVA.Bezeichnung;
            tbErlaeuterung1.Text = refVA.Erlaeuterung;
            tbErlaeuterung2.Text = refVA.Erlaeuterung2;
            // The picture is a file in the program's picture folder; a missing one leaves the space
            // empty.
            try
            {
                imgBild.Source = new BitmapImage(new Uri(Path.Combine(Anwendung.Bilderpfad, refVA.Bild)));
            }
            catch (Exception) { }
        }

        private void CloseButton_Click(object sender, RoutedEventArgs e)
        {
            // Like AnordnungInfoDialog: information only, so closing reports true.
            this.DialogResult = true;
        }
    }
}
