/*
 * Holds the inputs and results of one cable load calculation, keeping reference data objects
 * alongside ID properties that resolve them through KabelReferenz. Insulation, conductor material,
 * cable kind and the reference temperature are derived from the chosen construction type and
 * reference installation method, so those two must be set before the derived getters are read.
 * Equality compares inputs, factors and results field by field, using IDs for the referenced
 * objects.
 */
using System;
using System.Linq;
using Kabel;
using InstromKernel;

namespace Strombelastbarkeit.Daten
{
    public class BerechnungsDaten
    {
        public string Version { get; private set; }

        /// <summary>
        /// RefVA
        /// </summary>
        public RefVerlegeart RefVA { get; set; }
        public enmVDE_298 VDE_298 { get; set; }

        /// <summary>
        /// The getter needs RefVA to be set. The setter searches the reference installation methods
        /// for the current VDE_298 value, so VDE_298 must already be set (the constructor does
        /// this), and an unknown ID leaves RefVA null.
        /// </summary>
        public string RefVAID
        {
            get { return RefVA.ID; }
            set { RefVA = KabelReferenz.RefVerlegearten(VDE_298).Where(o => o.ID == value).FirstOrDefault(); }
        }

        public IsoMaterial IsoMaterial { get { return Leitungsbauart.Isomaterial; } }
        public Leitermaterial Leitermaterial { get { return Leitungsbauart.Leitermaterial; } }
        public Leitungsart Leitungsart { get { return Leitungsbauart.Leitungsart; } }

        /// <summary>
        /// Betriedsart
        /// </summary>
        public Betriebsart Betriebsart { get; set; }

        /// <summary>
        /// As with RefVAID, an ID not found in KabelReferenz.Betriebsarten leaves Betriebsart null.
        /// </summary>
        public int BetriebsartID
        {
            get { return Betriebsart.ID; }
            set { Betriebsart = KabelReferenz.Betriebsarten.Where(o => o.ID == value).FirstOrDefault(); }
        }

        /// <summary>
        /// LeitungsbauartID
        /// </summary>
        public LeitungsBauart Leitungsbauart { get; set; }

        public string LeitungsbauartID
        {
            get { return Leitungsbauart.ID; }
            set { Leitungsbauart = KabelReferenz.Leitungsbauarten.Where(o => o.ID == value).FirstOrDefault(); }
        }

        /// <summary>
        /// AnordnungID
        /// </summary>
        public int AnordnungID { get; set; }


        /// <summary>
        /// Checks RefVA first because RefVAID would dereference it. It then looks up AnordnungID
        /// among the arrangements of that installation method and gives null when none matches.
        /// </summary>
        public Anordnung Anordnung
        {
            get { return RefVA == null ? null : DatenManager.Instance.KabelDB.GetAnordnungen(RefVAID).Where(o => o.ID == AnordnungID).FirstOrDefault(); }
        }

        public int AnzahlStromkreise { get; set; }

        public int AnzahlParalelleLeiter { get; set; }

        public double Bezugstemperatur { get { return RefVA.Bezugstemperatur; } }

        /// <summary>
        /// Belastungsstrom
        /// </summary>
        public double StromVorgabe { get; set; }

        /// <summary>
        /// Temperatur
        /// </summary>
        public double Umgebungstemperatur { get; set; }

        /// <summary>
        /// Faktor_Haef
        /// </summary>
        public double Faktor_Haeuf { get; set; }

        /// <summary>
        /// Faktor_Temp
        /// </summary>
        public double Faktor_Temp { get; set; }

        public double Querschnitt { get; set; }

        public double StromBerechnet { get; set; }

        /// <summary>
        /// VDE_298 is set here so that later RefVAID lookups search the matching table, and Version
        /// records the application name at creation.
        /// </summary>
        public BerechnungsDaten(enmVDE_298 _VDE_298)
        {
            VDE_298 = _VDE_298;
            Version = Anwendung.ApplicationName;
        }

        /// <summary>
        /// Only an exact BerechnungsDaten type can match, and referenced objects are compared by
        /// ID, so distinct objects with equal IDs count as equal; every ID getter used here needs
        /// its object set.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj != null && obj.GetType() == typeof(BerechnungsDaten))
            {
                BerechnungsDaten bd = (BerechnungsDaten) obj;

                return this.AnzahlStromkreise == bd.AnzahlStromkreise &&
                       this.BetriebsartID == bd.BetriebsartID &&
                       this.Bezugstemperatur == bd.Bezugstemperatur &&
                       this.Faktor_Haeuf == bd.Faktor_Haeuf &&
                       this.Faktor_Temp == bd.Faktor_Temp &&
                       this.AnordnungID == bd.AnordnungID &&
                       this.Querschnitt == bd.Querschnitt &&
                       this.StromVorgabe == bd.StromVorgabe &&
                       this.Umgebungstemperatur == bd.Umgebungstemperatur &&
                       this.RefVAID == bd.RefVAID && 
                       this.LeitungsbauartID == bd.LeitungsbauartID;
            }

            return false;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }
}
