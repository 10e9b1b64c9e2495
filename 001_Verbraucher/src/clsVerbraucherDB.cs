namespace Verbraucher
{
	using System;
	using System.Collections.Generic;
	using System.Data.OleDb;
	using System.Globalization;

	using SyviNor;

	/// <summary>
	/// ''' Stellt Zugriff auf die Verbraucherdatenbank bereit
	/// ''' 
	/// ''' </summary>
	/// ''' <remarks>
	/// ''' Schnittstellenbeschreibung:
	/// ''' Schnittstellen_Standard_Datenbank - TEAM-KOMPONENTEN.pdf
	/// ''' </remarks>
	public class clsVerbraucherDB
	{

		//'' Titelliste der Verbraucher mit Dictionary für schnellen Zugriff 
		public static Dictionary<int, string> Titelliste;

		//'' Datenbankhandle der Verbraucherdatenbank
		private clsDatabase DB;

		public clsVerbraucherDB(string VerbraucherDatenbankName, string Gruppendatei, string Benutzer, string Passwort, string Land, bool ReadOnlyModus = true)
		{
			DB = new clsDatabase();
			DB.Open(VerbraucherDatenbankName, Gruppendatei, Benutzer, Passwort, ReadOnlyModus, false);
		}

		public void Close()
		{
			// Close may be called more than once; after it the instance holds no database handle
			// and further queries fail.
			if (DB != null)
			{
				DB.Close();
			}
			DB = null;
		}

		//'' Textwert für ein SQL-Literal maskieren
		private static string SqlText(string Wert)
		{
			// Doubling single quotes keeps the value inside its SQL string literal; null becomes
			// an empty literal rather than throwing.
			return Wert == null ? "" : Wert.Replace("'", "''");
		}

		//'' Ganzzahl für SQL prüfen
		private static string SqlZahl(string Wert)
		{
			// int.Parse rejects anything that is not a plain integer, so only digits with an
			// optional sign and surrounding whitespace reach the SQL text; out-of-range values
			// throw OverflowException.
			return int.Parse(Wert, NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);
		}

		//'' Kommagetrennte Liste von Ganzzahlen für SQL prüfen
		private static string SqlZahlenliste(string Liste)
		{
			// An empty entry, such as from a trailing comma, makes SqlZahl throw, so the whole
			// query fails rather than silently dropping the entry.
			string[] Teile = Liste.Split(',');
			for (int i = 0; i < Teile.Length; i++)
			{
				Teile[i] = SqlZahl(Teile[i]);
			}
			return string.Join(",", Teile);
		}

		/// <summary>
		/// ''' Generiert die Verbrauchertitelliste als Dictionary 
		/// ''' </summary>
		///'''  
		///''' <returns>true Initialisierung ist erfolgt
		///''' false  Fehler aufgetreten</returns>
		public bool InitTiteliste()
		{
			string sql = "Select distinct ID, NAME From VERBRAUCHER order by ID";
			OleDbDataReader reader = null;

			try
			{
				//'' neue Verbrauchertitelliste generieren
				Titelliste = new Dictionary<int, string>();

				//''Datensätze holen 
				reader = DB.GetDataReader(sql);

				while (reader.Read())
				{
					//'' ID, Name auslesen
					int VerbraucherID = clsDatabase.IntegerAuslesen(reader, 0, -1);
					string Name = clsDatabase.StringAuslesen(reader, 1, "");
					// The indexer overwrites instead of throwing, so a repeated ID keeps the name
					// of the last row read; rows with a missing ID all land under -1.
					Titelliste[VerbraucherID] = Name;
				}

				return true;
			}
			catch (Exception ex)
			{
				AppError.Message(ex, sql, false);
				return false;
			}
			finally
			{
				if (reader != null)
				{
					reader.Close();
				}
			}
		}


		/// <summary>
		/// ''' Liefert eine Liste aller Verbraucher, die zum Netzsystem und 
		/// ''' Anzahl Außleiter passen
		/// ''' </summary>
		///'''
		///''' <param name="Netzsystem">Netzsystem</param>
		///''' <param name="Schutzleiter">Schutzleiter</param>
		///''' <param name="AnzahlLeiter">Anzahl Außenleiter</param>
		///''' <param name="Liste">Liste der Verbrauchernamen</param>
		///''' 
		///''' <returns>true  Initialisierung ist erfolgt
		///''' false Fehler aufgetreten</returns>
		public bool VerbraucherListe(string Netzsystem, string Schutzleiter, int AnzahlLeiter, ref List<stcVerbraucher> Liste, string VerbraucherSymbolIDListe_ausgenommen)

		{
			OleDbDataReader reader = null;
			string sql = "";
			try
			{
				//'SQL Statement bereit stellen
				sql = "Select ID, NAME, SYMBOL From VERBRAUCHER Where NETZFORM = '" + SqlText(Netzsystem) + "' and LEITERANZ = " + AnzahlLeiter + " and SCHUTZLEITER = '" + SqlText(Schutzleiter) + "' and SYMBOL > -1";
				//'' Die in Schaltungssynonmym bereits verwendeten Symbole rausnehmen
				if (!string.IsNullOrEmpty(VerbraucherSymbolIDListe_ausgenommen))
				{
					// Each list entry is parsed as an integer and written back in invariant form,
					// so "3, 7" becomes "3,7"; a non-numeric entry throws FormatException, which
					// the catch below reports and turns into false.
					sql = sql + " and SYMBOL not in (" + SqlZahlenliste(VerbraucherSymbolIDListe_ausgenommen) + ")";
				}


				// A null list is created here and an existing list is emptied, so on return the
				// list holds only the rows of this query; on failure it may hold a partial result.
				if ((Liste == null))
				{
					Liste = new List<stcVerbraucher>();
				}
				else
				{
					//'' alten Inhalt löschen
					Liste.Clear();
				}

				//'Datensätze holen ()
				reader = DB.GetDataReader(sql);

				while (reader.Read())
				{

					stcVerbraucher Verbraucher;
					Verbraucher.VerbraucherID = clsDatabase.IntegerAuslesen(reader, 0, -2);
					Verbraucher.Name = clsDatabase.StringAuslesen(reader, 1, "");
					// Value throws when SYMBOL is null, which ends the whole read and returns
					// false; the filter SYMBOL > -1 already excludes null rows in SQL.
					Verbraucher.SymbolID = clsDatabase.IntegerAuslesen(reader, 2).Value;

					Liste.Add(Verbraucher);
				}

				return true;
			}
			catch (Exception ex)
			{
				AppError.Message(ex, sql, false);
				return false;
			}
			finally
			{
				// The reader is closed even after an exception so the connection is not left with
				// an open reader.
				if (reader != null)
				{
					reader.Close();
				}
			}

		}


		/// <summary>
		/// ''' Liefert eine Liste aller Verbraucher, die zum Netzsystem 
		/// ''' passen (anderer Parametersatz durch BriefKapseln).
		/// ''' </summary>
		///'''
		///''' <param name="Netzsystem">Netzsystem</param>
		///''' <param name="Liste">Liste der Verbrauchernamen</param>
		///''' 
		///''' <returns>null ohne Fehler. Liste gewünschter Verbraucher 
		///''' Exception bei Fehler</returns>
		public Exception VerbraucherListe2(string Netzsystem, ref List<stcVerbraucher2> Liste)
		{
			OleDbDataReader reader = null;

			try
			{

				//'SQL Statement bereit stellen
				string sql = "Select ID, NAME, SCHUTZLEITER, LEITERANZ From VERBRAUCHER Where NETZFORM = '" + SqlText(Netzsystem) + "' order by ID";

				if ((Liste == null))
				{
					Liste = new List<stcVerbraucher2>();
				}
				else
				{
					//'' alten Inhalt löschen
					Liste.Clear();
				}

				//'Datensätze holen ()
				reader = DB.GetDataReader(sql);

				while (reader.Read())
				{
					stcVerbraucher2 Verbraucher;
					Verbraucher.VerbraucherID = clsDatabase.IntegerAuslesen(reader, 0, -2);
					Verbraucher.Name = clsDatabase.StringAuslesen(reader, 1, "");
					Verbraucher.SchutzLeiter = clsDatabase.StringAuslesen(reader, 2, "");
					// A null LEITERANZ throws here, and the exception is handed back to the caller
					// instead of being reported.
					Verbraucher.LeiterAnz = clsDatabase.IntegerAuslesen(reader, 3).Value;

					Liste.Add(Verbraucher);
				}

				// Returns null on success and the caught exception on failure; nothing is reported
				// here, so the caller decides how to show the error.
				return null;
			}
			catch (Exception ex)
			{
				return ex;
			}
			finally
			{
				if (reader != null)
				{
					reader.Close();
				}
			}

		}


		/// <summary>
		/// ''' VerbraucherName
		/// '''   
		/// ''' </summary>
		///'''
		///''' <param name="VerbraucherID">Verbraucher ID</param>
		///'''  
		///'''
		///''' <returns>Verbrauchername
		///''' "" bei Fehler oder Verbraucher gibt es nicht</returns>
		public string GetVerbraucherName(int VerbraucherID)
		{
			OleDbDataReader reader = null;
			string sql = "";

			string Name = "";

			try
			{

				//'SQL Statement bereit stellen
				sql = "Select NAME From VERBRAUCHER Where ID=" + VerbraucherID;

				//'Datensätze holen ()
				reader = DB.GetDataReader(sql);

				//'gibt es überhaupt einen Datensatz?
				if (reader.Read())
				{
					Name = clsDatabase.StringAuslesen(reader, 0, "");
				}

				// An unknown ID gives an empty name, the same as a read error, so the two cases
				// look alike to the caller.
				return Name;
			}
			catch (Exception ex)
			{
				AppError.Message(ex, sql, false);
				return "";
			}
			finally
			{
				if (reader != null)
				{
					reader.Close();
				}
			}

		}


		/// <summary>
		/// ''' Ausgangssituation Verbraucher auswerten
		/// ''' Hinweis: bei Status NICHT AKTIV = 1  liegt auch 
		/// ''' nur der Musterwert vor
		/// '''  
		/// ''' </summary>
		///'''  
		///'''<param name="VerbraucherID">Verbraucher ID</param>
		///'''<param name="P">Wirkleistung</param>
		///'''<param name="Q">Blindeistung</param>
		///'''<param name="Steckdose">Steckdose (Ja/Nein)</param>
		///'''<param name="Cos">Cos</param>
		///'''<param name="Anlaufstrom">Anlaufstrom</param>
		///'''<param name="Anlaufcos">AnlaufCos</param>
		///'''<param name="Anlauf">Anlauf</param>
		///'''<param name="An">An</param>
		///'''<param name="Anforderung">Anforderung</param>
		///'''<param name="Schutzpegel">Schutzpegel</param>
		///'''<param name="SymbolID">Symbol ID</param>
		///'''<param name="KonstLeistung">konstante Leistung(Ja/Nein)</param>
		///'''<param name="Sternpunkt">Sternpunkt</param>
		///'''<param name="Last">Last</param>
		public bool MusterVerbraucher(string VerbraucherID, ref double Param_PNenn, ref double Param_QNenn, ref bool Param_Steckdose, ref double Param_Cos, ref int Param_AnlaufStrom, ref double Param_AnlaufCos, ref bool Param_Anlauf, ref bool Param_An, ref string Param_Anforderung, ref double Param_Schutzpegel, ref int Param_SymbolID, ref bool Param_KonstLeistung, ref bool Param_Sternpunkt, ref bool Param_Last, ref bool Param_Uess)
		{

			OleDbDataReader reader = null;
			string sql = "";

			try
			{

				//'SQL Statement bereit stellen
				sql = "Select * From VERBRAUCHER Where ID = " + SqlZahl(VerbraucherID);

				//'Datensätze holen ()
				reader = DB.GetDataReader(sql);

				//'gibt es überhaupt einen Datensatz?
				if (reader.Read())
				{
					//'Datensatz auslesen
					Param_PNenn = clsDatabase.DoubleAuslesen(reader, "P_Default", 0);
					Param_QNenn = clsDatabase.DoubleAuslesen(reader, "Q_Default", 0);
					Param_Steckdose = clsDatabase.BooleanAuslesen(reader, "Steckdose_Default", false);
					Param_Cos = clsDatabase.DoubleAuslesen(reader, "Cos_Default", 0);
					Param_AnlaufStrom = clsDatabase.IntegerAuslesen(reader, "Anlaufstrom_Default", 0);
					Param_AnlaufCos = clsDatabase.DoubleAuslesen(reader, "ANLAUFCOS_Default", 0);
					Param_Anlauf = clsDatabase.BooleanAuslesen(reader, "ANLAUF_Default", false);
					// The switch default falls back to true when the column is empty, unlike the
					// other flags, which fall back to false.
					Param_An = clsDatabase.BooleanAuslesen(reader, "SCHALTER_Default", true);
					Param_Anforderung = clsDatabase.StringAuslesen(reader, "ANFORDERUNG_Default", "");
					// The stored value is multiplied by 1000 before it is returned, so a stored
					// 0.5 comes back as 500; callers receive the scaled value, not the column
					// value.
					Param_Schutzpegel = clsDatabase.DoubleAuslesen(reader, "SCHUTZPEGEL_Default", 0) * 1000;
					Param_SymbolID = clsDatabase.IntegerAuslesen(reader, "Symbol", -1);

					Param_KonstLeistung = clsDatabase.BooleanAuslesen(reader, "KONSTLEISTUNG", false);
					Param_Sternpunkt = clsDatabase.BooleanAuslesen(reader, "STERNPUNKT", false);
					Param_Last = clsDatabase.BooleanAuslesen(reader, "Last", false);

					Param_Uess = clsDatabase.BooleanAuslesen(reader, "uess", false);
				}

				// When no row matches, true is still returned and every ref parameter keeps the
				// value the caller passed in.
				return true;
			}
			catch (Exception ex)
			{
				AppError.Message(ex, sql, false);
				return false;
			}
			finally
			{
				if (reader != null)
				{
					reader.Close();
				}
			}

		}

		/// <summary>
		/// ''' VerbraucherEigenschaften auswerten
		/// '''   
		/// ''' </summary>
		///'''  
		///''' <returns> true ohne Fehler
		///''' false Fehler</returns>
		///''' 
		///''' <remarks>
		///''' 
		///'''Veränderbar	
		///'''0	Istwert
		///'''1	Nicht Aktiv
		///'''2	Aktiv
		///'''3	Nicht veränderbar
		///'''4	wird berechnet
		///''' 
		///''' </remarks>
		public bool VerbraucherEigenschaften(string VerbraucherID, ref bool Verteiler_visible, ref int Status_P, ref int Status_Q, ref int Status_cos, ref int Status_Steckdose, ref int Status_Anlaufstrom, ref int Status_Wirkungsgrad, ref int Status_ANLAUFCOS, ref int Status_ANLAUF, ref int Status_SCHALTER, ref int Status_Anforderung,

			ref int Status_Schutzpegel)
		{
			OleDbDataReader reader = null;
			string sql = "";


			try
			{

				//'SQL Statement bereit stellen
				sql = "Select * From VERBRAUCHER Where ID = " + SqlZahl(VerbraucherID);

				//'Datensätze holen ()
				reader = DB.GetDataReader(sql);

				//'gibt es überhaupt einen Datensatz?
				if (reader.Read())
				{
					//'Datensatz auslesen

					Verteiler_visible = clsDatabase.BooleanAuslesen(reader, "Verteilung", false);

					Status_P = clsDatabase.IntegerAuslesen(reader, "P_Status", 0);
					Status_Q = clsDatabase.IntegerAuslesen(reader, "Q_Status", 0);
					Status_cos = clsDatabase.IntegerAuslesen(reader, "Cos_Status", 0);
					Status_Steckdose = clsDatabase.IntegerAuslesen(reader, "Steckdose_Status", 0);
					Status_Anlaufstrom = clsDatabase.IntegerAuslesen(reader, "Anlaufstrom_Status", 0);
					Status_ANLAUFCOS = clsDatabase.IntegerAuslesen(reader, "ANLAUFCOS_Status", 0);
					Status_ANLAUF = clsDatabase.IntegerAuslesen(reader, "ANLAUF_Status", 0);
					Status_SCHALTER = clsDatabase.IntegerAuslesen(reader, "SCHALTER_Status", 0);
					// These three columns have no fallback, so a null value throws and the method
					// returns false, leaving earlier fields already assigned.
					Status_Anforderung = clsDatabase.IntegerAuslesen(reader, "ANFORDERUNG_Status").Value;
					Status_Schutzpegel = clsDatabase.IntegerAuslesen(reader, "SCHUTZPEGEL_Status").Value;
					Status_Wirkungsgrad = clsDatabase.IntegerAuslesen(reader, "Wirkungsgrad_Status").Value;
				}

				// As in MusterVerbraucher, a missing row returns true with all ref parameters left
				// unchanged.
				return true;
			}
			catch (Exception ex)
			{
				AppError.Message(ex, sql, false);
				return false;
			}
			finally
			{
				if (reader != null)
				{
					reader.Close();
				}
			}

		}
		/// <summary>
		/// ''' Struktur zur Aufnahme der RAW-Einträge der VERBRAUCHER-Tabelle,
		/// ''' die aufgrund der Schutzeinrichtung gefiltert 
		/// ''' werden hier nur die beiden Felder mit der eindeutigen ID und
		/// ''' dem Namen des Symbols.
		/// </summary>
		public struct stcVerbraucher
		{
			public int VerbraucherID;
			public int SymbolID;
			public string Name;

		}

		/// <summary>
		/// ''' Struktur zur Aufnahme der RAW-Einträge der VERBRAUCHER-Tabelle
		/// </summary>
		public struct stcVerbraucher2
		{
			public int VerbraucherID;
			public string Name;
			public string SchutzLeiter;
			public int LeiterAnz;

		}

	}

}
