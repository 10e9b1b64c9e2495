using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using Kabel;
using Strombelastbarkeit.Daten;

namespace Strombelastbarkeit.Controls
{
    /// <summary>
    /// Reference currents (30 °C, one circuit) of every installation method of the chosen edition.
    /// </summary>
    public partial class RefVATable : UserControl
    {
        public RefVATable()
        {
            InitializeComponent();
        }

        public void UpdateTabelle(BerechnungsDaten bd, List<double> querschnitte)
        {
            IList<RefVerlegeart> refVAs = KabelReferenz.RefVerlegearten(bd.VDE_298);
            List<Kabel.Strombelastbarkeit> werte = DatenManager.Instance.GetStrombelastbarkeiten(bd.Leitungsbauart, bd.Betriebsart);
            // A RefVA of null (no match in this edition) highlights no column.
            TabellenAnsicht.Fuellen(Tabelle, refVAs.Select(o => o.ID).ToList(), querschnitte,
                (s, q) => TabellenAnsicht.Imax30(werte?.Where(o => o.RefVA.ID == refVAs[s].ID), q),
                refVAs.IndexOf(bd.RefVA), bd.Querschnitt);
        }
    }
}
