using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using Kabel;
using Strombelastbarkeit.Daten;

namespace Strombelastbarkeit.Controls
{
    /// <summary>
    /// Currents of the chosen installation method for each ambient temperature of the insulation.
    /// </summary>
    public partial class TemperaturTable : UserControl
    {
        public TemperaturTable()
        {
            InitializeComponent();
        }

        public void UpdateTabelle(BerechnungsDaten bd, List<double> querschnitte)
        {
            // Without a RefVA there is no reference temperature, and the table stays empty.
            List<Temperaturfaktor> faktoren = bd.RefVA == null ? null : DatenManager.Instance.GetTempFaktoren(bd);
            List<Kabel.Strombelastbarkeit> werte = bd.RefVA == null ? null : DatenManager.Instance.GetStrombelastbarkeiten(bd.RefVA, bd.Leitungsbauart, bd.Betriebsart);
            faktoren = faktoren == null ? new List<Temperaturfaktor>() : faktoren.OrderBy(o => o.Umgebungstemperatur).ToList();
            TabellenAnsicht.Fuellen(Tabelle, faktoren.Select(o => o.Umgebungstemperatur + " °C").ToList(), querschnitte,
                (s, q) => TabellenAnsicht.Imax30(werte, q) * faktoren[s].TempFaktor,
                faktoren.FindIndex(o => o.Umgebungstemperatur == (int)bd.Umgebungstemperatur), bd.Querschnitt);
        }
    }
}
