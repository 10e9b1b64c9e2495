/*
 * Shows a modal window that explains cable arrangement: every caption and the three explanation
 * texts are looked up through Translate when it loads, and the back button closes it with a true
 * result.
 */
using System.Windows;
using System.Windows.Controls;

namespace Strombelastbarkeit.Controls
{
    /// <summary>
    /// Interaction logic for AnordnungInfoDialog.xaml
    /// </summary>
    public partial class AnordnungInfoDialog : Window
    {
        public AnordnungInfoDialog()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Texts are filled here rather than in the constructor, once the named controls from the
        /// XAML exist and the window is loading.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            this.Title = InstromKernel.Anwendung.ApplicationName + " " + InstromKernel.Anwendung.Translate("Kabelanordnung");
            GroupBox.Header  = InstromKernel.Anwendung.Translate("Die Bedeutung der Kabelanordnung");
            tbErlaeuterung1.Text = InstromKernel.Anwendung.Translate("IPStrombelastbarkeit_Anordnung_Erl1");

            tbErlaeuterung2.Text = InstromKernel.Anwendung.Translate("IPStrombelastbarkeit_Anordnung_Erl2");

            tbErlaeuterung3.Text = InstromKernel.Anwendung.Translate("IPStrombelastbarkeit_Anordnung_Erl3");

            CloseButton.Content = InstromKernel.Anwendung.Translate("Zurück");
        }

        private void CloseButton_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
        }
    }
}
