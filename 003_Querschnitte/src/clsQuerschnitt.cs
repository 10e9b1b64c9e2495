/*
 * Holds one Querschnitt record as read from the database: ID, Querschnitt, Wirkwiderstandbelag,
 * ReduziertPE_PEN_Q, Kommentar and the position it was loaded at. ID and Index can only be set
 * through the constructor, while the other values stay writable afterwards.
 */
using System;
using SyviNor;
using InstromKernel;

namespace Querschnitte
{
    public class clsQuerschnitt
    {


        private int intID;
        public int ID { get { return intID; } }		// Get: Id;  wird vom Konstruktor initialisiert
        /// <summary>
        /// Starts at -1, meaning "no position yet", and is overwritten at the end of the
        /// constructor.
        /// </summary>
        private int intIndex = -1;
        public int Index { get { return intIndex; } }       // Get: Index;  wird vom Konstruktor initialisiert
        private double _Querschnitt;
        public double Querschnitt { get { return _Querschnitt; } set { _Querschnitt = value; } }
        private double _Wirkwiderstandbelag;
        public double Wirkwiderstandbelag { get { return _Wirkwiderstandbelag; } set { _Wirkwiderstandbelag = value; } }
        private string _Kommentar;
        public string Kommentar { get { return _Kommentar; } set { _Kommentar = value; } }
        private double _ReduziertPE_PEN_Q;
        public double ReduziertPE_PEN_Q { get { return _ReduziertPE_PEN_Q; } set { _ReduziertPE_PEN_Q = value; } }




        /// <summary>
        /// Stores the values exactly as given, with no range or null checks.
        /// </summary>
        public clsQuerschnitt(int intIDInit, double dblQuerschnittInit, double dblWirkwiderstandbelagInit, double dblReduziertPE_PEN_QInit, string strKommentar, int intIndexInit)
        {
            intIndex = -1;        // solange Wert noch nicht gesetzt ist

            intID = intIDInit;
            Querschnitt = dblQuerschnittInit;
            Wirkwiderstandbelag = dblWirkwiderstandbelagInit;
            ReduziertPE_PEN_Q = dblReduziertPE_PEN_QInit;
            Kommentar = strKommentar;
            // In the service, this is the row's position in the loaded list, so Item(x.Index)
            // returns x.
            intIndex = intIndexInit;
        }
    }
}
