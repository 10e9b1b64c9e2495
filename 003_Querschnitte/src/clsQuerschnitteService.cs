/*
 * Loads every row of the Querschnitt table, ordered by Querschnitt, into QuerschnitteListe as soon
 * as the service is constructed, then gives access by position or by value. The constructor opens
 * the database with the settings in Anwendung, lets HoleQuerschnitte fill the list, and then
 * closes the connection. Errors are passed to AppError and are not thrown, so callers have to cope
 * with a list that is null or only partly filled.
 */
using System;
using System.Collections.Generic;
using SyviNor;
using System.Data.OleDb;
using Microsoft.VisualBasic;
using InstromKernel;


namespace Querschnitte
{
    public class clsQuerschnitteService
    {
        public event OnLoadCompletedEventHandler OnLoadCompleted;
        public delegate void OnLoadCompletedEventHandler();

        /// <summary>
        /// Stays null if the database could not be opened, and Item and FindItem then throw a
        /// NullReferenceException.
        /// </summary>
        public List<clsQuerschnitt> QuerschnitteListe = null;


        public clsQuerschnitteService()
        {
            try
            {
                clsDatabase db = new clsDatabase();
                if (db.Open(Anwendung.QuerschnittDatenbank, Anwendung.Gruppendatei, Anwendung.Benutzer, Anwendung.Passwort, true, false))
                {
                    HoleQuerschnitte(db);
                    db.Close();
                }

            }
            catch (Exception ex)
            {
                AppError.Message(ex, false);
            }
        }

        public clsQuerschnitt Item(int index)
        {
            // A position outside the list throws ArgumentOutOfRangeException.
            return (QuerschnitteListe[index]);
        }
        // Quelle: http://www.codeproject.com/Articles/450892/A-simple-way-to-add-a-searching-method-in-a-new-co

        public clsQuerschnitt FindItem(double dblQuerschnitt = -1, double dblWirkwiderstandbelag = -1)
        {
            clsQuerschnitt zQuerschnitt = null;


            foreach (clsQuerschnitt item in QuerschnitteListe)
            {
                // A value of -1 matches anything, so FindItem(2.5) returns the first entry with
                // Querschnitt 2.5 whatever its Wirkwiderstandbelag, FindItem() returns the first
                // entry, and no match returns null. Doubles are compared for exact equality.
                if ( ((item.Querschnitt == dblQuerschnitt) || (dblQuerschnitt == -1)) &
                      ((item.Wirkwiderstandbelag == dblWirkwiderstandbelag) || (dblWirkwiderstandbelag == -1))  )
                {
                    zQuerschnitt = item;
                    break;
                }
            }
            return zQuerschnitt;
        }

        private bool HoleQuerschnitte(clsDatabase db)
        {
            string strSql = null;		// bei Fehlermeldung kann strSql zumindest geloggt werden
            string strFelder = "ID, Querschnitt, Wirkwiderstandbelag, ReduziertPE_PEN_Q, Kommentar";
            string strSort = " order by Querschnitt";
            OleDbDataReader dbReader = null;		

            try
            {
                // Sorting here fixes the list order, which Index and FindItem's "first match" both
                // depend on.
                strSql = "Select " + strFelder + " From Querschnitt" + strSort;
                dbReader = db.GetDataReader(strSql);

                clsQuerschnitt itmQuerschnitt = null;
                int intIndex = 0;
                // Replaces any earlier list, and if reading fails partway, the rows read so far
                // stay in it.
                QuerschnitteListe = new List<clsQuerschnitt>();
                while (dbReader.Read())
                {
                    itmQuerschnitt = new clsQuerschnitt(
                                clsDatabase.IntegerAuslesen(dbReader, 0).Value, clsDatabase.DoubleAuslesen(dbReader, 1, 0),
                                clsDatabase.DoubleAuslesen(dbReader, 2, 0), clsDatabase.DoubleAuslesen(dbReader, 3, 0),
                                clsDatabase.StringAuslesen(dbReader, 4, ""), intIndex);
                    // Incremented after each row, so Index always equals the row's position in the
                    // list.
                    intIndex++;
                    QuerschnitteListe.Add(itmQuerschnitt);		
                }
                
                
                return true;
            }
            catch (Exception ex)
            {
                AppError.Message(ex, strSql, false);
                return false;
            }
            finally
            {
                // Runs whether the read succeeded or failed, so the reader is always released.
                if (dbReader != null) dbReader.Close();
            }
        }


    }
}
