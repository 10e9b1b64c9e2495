using Strombelastbarkeit.Daten;

namespace Strombelastbarkeit
{
    public static class Rechner
    {
        /// <summary>
        /// Permissible current per VDE 0298-4: the reference value of one conductor times the
        /// temperature and grouping factors times the number of parallel conductors (the inverse of
        /// DatenManager.GetMinQuerschnittFromBelastung). Both factors are left in bd; a NaN from the
        /// tables passes through to the result.
        /// </summary>
        public static double GetStrombelastbarkeit(BerechnungsDaten bd)
        {
            bd.Faktor_Temp = DatenManager.Instance.GetTempFaktor(bd);
            bd.Faktor_Haeuf = DatenManager.Instance.GetHaufFaktor(bd);
            return DatenManager.Instance.GetStrombelastbarkeitReferenz(bd) * bd.Faktor_Temp * bd.Faktor_Haeuf * bd.AnzahlParalelleLeiter;
        }
    }
}
