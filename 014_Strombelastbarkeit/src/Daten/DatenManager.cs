/*
 * Lazily creates one shared instance that opens the cable database with the application's
 * connection settings and forwards calculation queries to it. Most methods unpack a
 * BerechnungsDaten into the IDs and values the database calls take, so the data object's
 * construction type, operating mode and installation method must be set first. Cross-section
 * values come from a separate service held in a field.
 */
using System.Collections.Generic;
using Querschnitte;
using Kabel;
using InstromKernel;

namespace Strombelastbarkeit.Daten
{
    class DatenManager
    {
        static DatenManager _instance;

        Kabel.clsKabelDB _kabelDB;

        public static DatenManager Instance
        {
            get {
                // The instance, and with it the database connection, is created on first access.
                if (_instance == null)
                {
                    _instance = new DatenManager();
                }

                return _instance;
            }
        }

        public Kabel.clsKabelDB KabelDB
        {
            get { return _kabelDB; }
        }

        clsQuerschnitteService svc = new clsQuerschnitteService();

        private DatenManager()
        {
            _kabelDB = new clsKabelDB(Anwendung.KabelDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, "D", true);
        }

        public List<string> GetQuerschnittswerte()
        {
            List<string> res = new List<string>();

            // Each cross-section is returned as text through ToString, in the order the service
            // lists them.
            foreach (clsQuerschnitt qsSingle in svc.QuerschnitteListe)
            {
                res.Add(qsSingle.Querschnitt.ToString());
            }

            return res;
        }

        public List<string> GetUmgebungstemperaturen()
        {
            return KabelDB.GetUmgebungstemperaturen();
        }

        public double GetStrombelastbarkeitReferenz(BerechnungsDaten bd)
        {
            return KabelDB.GetStrombelastbarkeit(bd.RefVAID, bd.IsoMaterial.ID, bd.Leitungsart.ID, bd.Leitermaterial.ID, bd.Betriebsart.ID, bd.Querschnitt);
        }

        public double GetMinQuerschnittFromBelastung(BerechnungsDaten bd)
        {
            // The required current is divided by the grouping factor, the temperature factor and
            // the number of parallel conductors. For example, 100 A / (0.8 × 0.94 × 2) ≈ 66.5 A
            // per conductor, and that value is then used to look up the minimum cross-section.
            double belastung = bd.StromVorgabe / (bd.Faktor_Haeuf * bd.Faktor_Temp * bd.AnzahlParalelleLeiter);
            
            // NaN comes from 0/0 or a NaN input, and a negative value from a negative current or
            // factor; both return NaN without a database query.
            if (double.IsNaN(belastung) || belastung < 0)
            {
                return double.NaN;
            }

            return KabelDB.GetQuerschnittMin(bd.RefVAID, bd.IsoMaterial.ID, bd.Leitungsart.ID, bd.Leitermaterial.ID, bd.Betriebsart.ID, belastung);
        }

        public List<Kabel.Strombelastbarkeit> GetStrombelastbarkeiten(RefVerlegeart refVA, LeitungsBauart bauart, Betriebsart betriebsart)
        {
            return KabelDB.GetStrombelastbarkeiten(refVA, bauart, betriebsart);
        }

        public List<Kabel.Strombelastbarkeit> GetStrombelastbarkeiten(LeitungsBauart bauart, Betriebsart betriebsart)
        {
            return KabelDB.GetStrombelastbarkeiten(bauart, betriebsart);
        }

        /// <summary>
        /// Liefert zu den referenzierten Werten einen Kennwert der betriebsbedingten
        /// Erhöhung des Strombelastbarkeit des Kabels.
        /// </summary>
        /// <param name="bd"></param>
        /// <returns></returns>
        public double GetTempFaktor(BerechnungsDaten bd)
        {
            // Both temperatures are truncated to int before the lookup, so 25.9 is queried as 25.
            return KabelDB.GetTempFaktor((int)bd.Umgebungstemperatur, bd.IsoMaterial.ID, (int)bd.Bezugstemperatur);
        }

        public List<Temperaturfaktor> GetTempFaktoren(BerechnungsDaten bd)
        {
            return KabelDB.GetTempFaktoren(bd.IsoMaterial.ID, (int)bd.Bezugstemperatur);
        }

        /// <summary>
        /// Liefert zu den referenzierten Einstellungen den Faktor
        /// für die Häufung von Kabeln.
        /// </summary>
        /// <param name="bd"></param>
        /// <returns></returns>
        public double GetHaufFaktor(BerechnungsDaten bd)
        {
            // The arrangement ID is converted to a string, the form the database call takes.
            return KabelDB.GetHaufFaktor(bd.RefVAID, bd.AnordnungID.ToString(), bd.AnzahlStromkreise);
        }

        public List<Haeufungsfaktor> GetHaeufFaktoren(RefVerlegeart refVa, Anordnung anordnung)
        {
            return KabelDB.GetHaeufFaktoren(refVa, anordnung);
        }      
    }
}
