using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using Kabel;
using Strombelastbarkeit.Daten;

namespace Strombelastbarkeit.Controls
{
    /// <summary>
    /// Currents of the chosen installation method and arrangement for each number of circuits.
    /// </summary>
    public partial class StromkreisAnzahlTable : UserControl
    {
        public StromkreisAnzahlTable()
        {
            InitializeComponent();
        }

        public void UpdateTabelle(BerechnungsDaten bd, List<double> querschnitte)
        {
            // Anordnung reads the database on each access, so it is fetched once; without it or a
            // RefVA the table stays empty.
            Anordnung anordnung = bd.Anordnung;
            List<Haeufungsfaktor> faktoren = anordnung == null ? null : DatenManager.Instance.GetHaeufFaktoren(bd.RefVA, anordnung);
            List<Kabel.Strombelastbarkeit> werte = anordnung == null ? null : DatenManager.Instance.GetStrombelastbarkeiten(bd.RefVA, bd.Leitungsbauart, bd.Betriebsart);
            faktoren = faktoren == null ? new List<Haeufungsfaktor>() : faktoren.OrderBy(o => o.AnzahlStromkreise).ToList();
            TabellenAnsicht.Fuellen(Tabelle, faktoren.Select(o => o.AnzahlStromkreise.ToString()).ToList(), querschnitte,
                (s, q) => TabellenAnsicht.Imax30(werte, q) * faktoren[s].HaeufungsFaktor,
                faktoren.FindIndex(o => o.AnzahlStromkreise == bd.AnzahlStromkreise), bd.Querschnitt);
        }
    }
}
