using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.Globalization;
using System.Text;




namespace belnetor.MDE.Device.App
{
	/// <summary>
	/// Liste mit allen Tabellenspalten aus der Tabelle abaAiSchemaDetails
	/// </summary>
	public static class BarCode
	{
		/// <summary>
		/// Trennsymbol für prühfenden Gruppenwechsel bzw. Datenfelder unterschiedlicher Länge
		/// </summary>
		private const byte TRENNSYMBOL = 0x1d;



		#region Properties
		/// <summary>
		/// Gibt die aktuelle Liste mit den geparsten Barcodes wieder.
		/// </summary>
		public static List<AiSchemaDetails> AIList = new List<AiSchemaDetails>();
		/// <summary>
		/// Schema entries keyed by AI, loaded by Init. AIList holds the values parsed from
		/// barcodes.
		/// </summary>
		static Dictionary<string, AiSchemaDetails> _aiList = new Dictionary<string,AiSchemaDetails>();
		/// <summary>
		/// Computed lazily and kept after that. Init does not reset these values, so they are tied
		/// to the first schema loaded.
		/// </summary>
		static int		_minAiLength = 0;
		static int		_maxAiLength = 0;
		
		#endregion

		/// <summary>
		/// Liest, falls vorhanden, information eines AIs aus der Liste _aiList, und gibt sie 
		/// in einem AiSchemaDetails Objekt wieder
		/// </summary>
		/// <param name="ai">Identifikator, der nach Barcode bekannt sein muss</param>
		/// <returns><see cref="AiSchemaDetails"/></returns>
		public static AiSchemaDetails GetEANDefault(string ai)
		{
			AiSchemaDetails outEAN = null;
			try
			{
				// An unknown AI throws KeyNotFoundException, which is swallowed here, so the
				// method returns null.
				outEAN = _aiList[ai];
			}
			catch
			{;}
			return outEAN;
		}
		/// <summary>
		/// Liest, falls vorhanden, informationen eines AIs aus der Liste AIList, und gibt sie in
		/// einem AiSchemaDetails Objekt wieder zurück
		/// </summary>
		/// <param name="ai">Identifikator, der nach Barcode bekannt sein muss</param>
		/// <returns><see cref="AiSchemaDetails"/></returns>
		public static AiSchemaDetails GetEan(string ai)
		{
			AiSchemaDetails outEAN = null;
			for (int i = 0; i < AIList.Count; i++)
			{
				if (AIList[i].AI == ai)
				{
					outEAN = AIList[i];
					break;
				}
			}
			return outEAN;
		}
		/// <summary>
		/// Mofifiziert/fügt ein AiSichemaDetails Objekt in die Liste AIList ein
		/// </summary>
		/// <param name="ean"><see cref="AiSchemaDetails"/></param>
		public static void SetEan(AiSchemaDetails ean)
		{
			bool bExist = false;
			for (int i = 0; i < AIList.Count; i++)
			{
				if (AIList[i].AI == ean.AI)
				{
					bExist = true;
					// The replaced entry moves to the end of the list, so the list order follows
					// the order of the last update.
					AIList.RemoveAt(i);
					AIList.Add(ean);
					break;
				}
			}

			if (!bExist)
			{
				AIList.Add(ean);
			}
		}
		/// <summary>
		/// Löscht EAN/AI's aus der AIList, bei denen das Attribut Cache = false ist
		/// </summary>
		public static void ClearCache()
		{
			if (AIList.Count == 0)
				return;

			// Starts over after each removal so that index shifts from RemoveAt do not skip
			// entries.
			bool bIsSomeDeleted = true;
			while (bIsSomeDeleted)
			{
				bIsSomeDeleted = false;
				for (int i = 0; i < AIList.Count; i++)
				{
					if (!AIList[i].Cache)
					{
						bIsSomeDeleted = true;
						AIList.RemoveAt(i);
						break;
					}
				}
			}
		}
		/// <summary>
		/// Belädt die Listen AIList & _aiList mit allen EAN/AI's, die in der Datenbank vorgegeben sind (abaAiSchemaDetails)
		/// </summary>
		/// <param name="dbManager"></param>
		public static void Init(DBManager dbManager)
		{
			AIList.Clear();
			_aiList.Clear();

			string query = string.Empty;
			query =	@"SELECT  
					 abaAiSchemaDetails.AiSchemaID
					,abaAiSchemaDetails.AI
					,abaAiSchemaDetails.Bezeichnung 
					,abaAiSchemaDetails.Kurzbezeichnung
					,abaAiSchemaDetails.BezeichnerLaenge 
					,abaAiSchemaDetails.PlatzhalterLaenge
					,abaAiSchemaDetails.AnbruchLaenge 
					,abaAiSchemaDetails.Datenlaenge
					,abaAiSchemaDetails.Typ
					,abaAiSchemaDetails.VariableDatenlaenge 
					,abaAiSchemaDetails.HerkunftID
					,abaAiSchemaDetails.Pflichtfeld
					,abaAiSchemaDetails.Aenderbar 
					,abaAiSchemaDetails.Cache
					,abaAiSchemaDetails.Format
					,abaAiSchemaDetailsHerkunft.Typ AS HerkunftTyp
					,abaAiSchemaDetailsHerkunft.Wert	
					FROM 
					abaAiSchemaDetails LEFT JOIN abaAiSchemaDetailsHerkunft
					ON(abaAiSchemaDetails.HerkunftID = abaAiSchemaDetailsHerkunft.HerkunftID)
					WHERE abaAiSchemaDetails.AiSchemaID = 1";
					
			try
			{
				using (SqlCeDataReader dr = dbManager.ExecuteReader(query))
				{
					while (dr.Read())
					{
						/// gefundene AI's werden in der Methode in die entsprechenden Listen eingelesen
						loadAI(dr);	
					}
				}
			}
			catch
			{
				// Any read or cast error in loadAI ends here, and the original exception is lost.
				// A duplicate AI in the schema also ends here, because the dictionary Add throws.
				throw new Exception("Fehler bei initialisierung \nAiSchemaDetails");
			}
		}
		static void loadAI(SqlCeDataReader dr)
		{
			AiSchemaDetails ai = new AiSchemaDetails();
			ai.AiSchemaID					= (int)dr["AiSchemaID"];
			ai.AI							= (string)dr["AI"];
			ai.Kurzbezeichnung				= dr["Kurzbezeichnung"] == DBNull.Value ? string.Empty : (string)dr["Kurzbezeichnung"];
			ai.BezeichnerLaenge				= (int)dr["BezeichnerLaenge"];
			ai.PlatzhalterLaenge			= (int)dr["PlatzhalterLaenge"];
			ai.AnbruchLaenge				= (int)dr["AnbruchLaenge"];
			ai.Datenlaenge					= (int)dr["Datenlaenge"];
			ai.Typ							= (int)dr["Typ"];
			ai.VariableDatenlaenge			= Tools.KHKBooleanToBool((short)dr["VariableDatenlaenge"]);
			ai.HerkunftID					= dr["HerkunftID"] == DBNull.Value ? (int)0 : (int)dr["HerkunftID"];
			ai.Pflichtfeld					= Tools.KHKBooleanToBool((short)dr["Pflichtfeld"]);
			ai.Aenderbar					= Tools.KHKBooleanToBool((short)dr["Aenderbar"]);
			ai.Cache						= Tools.KHKBooleanToBool((short)dr["Cache"]);
			ai.Format						= dr["Format"] == DBNull.Value ? string.Empty : (string)dr["Format"];

			ai.aiSchemaDetailsHerkunft.HerkunftID = ai.HerkunftID;
			ai.aiSchemaDetailsHerkunft.Typ = dr["HerkunftTyp"] == DBNull.Value ? -1 : (int)dr["HerkunftTyp"] ;
			ai.aiSchemaDetailsHerkunft.Wert = dr["Wert"] == DBNull.Value ? string.Empty : (string)dr["Wert"];
			_aiList.Add(ai.AI, ai);
		}
		/// <summary>
		/// Drops the parsed values that are not cached before parsing, so values marked Cache stay
		/// from earlier scans.
		/// </summary>
		public static void Parse(StringBuilder barcode)
		{
			ClearCache();
			parse(barcode);
		}

		#region Helper-Methods
		static int getMinAiLaenge()
		{
			if (_minAiLength != 0)
				return _minAiLength;

			int min = 0;
			Dictionary<string, AiSchemaDetails>.Enumerator enume = _aiList.GetEnumerator();
			while (enume.MoveNext())
			{
				AiSchemaDetails xx = enume.Current.Value;
				if (min == 0)
					min = xx.AI.Length;
				else
				{
					if (xx.AI.Length < min)
						min = xx.AI.Length;
				}
			}
			_minAiLength = min;
			return min;
		}
		static int getMaxAiLength()
		{
			if (_maxAiLength != 0)
				return _maxAiLength;

			int max = 0;
			Dictionary<string, AiSchemaDetails>.Enumerator enume = _aiList.GetEnumerator();
			while (enume.MoveNext())
			{
				AiSchemaDetails xx = enume.Current.Value;
				if (max == 0)
					max = xx.AI.Length;
				else
				{
					if (xx.AI.Length > max)
						max = xx.AI.Length;
				}
			}
			_maxAiLength = max;
			return max;
		}

		public static bool IsAIIdentifikator(string ai)
		{
			bool result = false;
			Dictionary<string, AiSchemaDetails>.KeyCollection.Enumerator enu = _aiList.Keys.GetEnumerator();
			while (enu.MoveNext())
			{
				if (enu.Current.ToString() == ai)
				{
					result = true;
					break;
				}
			}
			return result;
		}
		public static string ExactDate(string date, string dateFormat)
		{
			DateTime DT;
			string result = string.Empty;


			if (date == "")
				return string.Empty;
			if (date == string.Empty)
				return string.Empty;

			try
			{
				// A day of "00" means the last day of the month. Example: "240200" becomes 29 Feb
				// 2024. The value is formatted with Tools.CurrentDateFormat; a parse failure
				// returns an empty string.
				if (date.IndexOf("00", 4) == 4)
				{
					date = date.Substring(0, 4);
					DT = DateTime.ParseExact(date, "yyMM", null);
					DT = DT.AddMonths(1);
					DT = DT.AddDays(-1);
				}
				else
				{
					DT = DateTime.ParseExact(date, dateFormat, null);
				}
				result = DT.ToString(Tools.CurrentDateFormat);
			}
			catch
			{
				result = string.Empty;
			}

			return result;
		}
		/// <summary>
		/// platzhalter gives the number of decimal places, counted from the right. Example: "12345"
		/// with "2" becomes "123.45" with the culture separator. A value with fewer digits than
		/// that, or a non-numeric platzhalter, returns empty.
		/// </summary>
		public static string ExactDecimal(string value, string platzhalter)
		{
			if (value == string.Empty)
				return string.Empty;

			if (platzhalter == string.Empty || platzhalter == "0")
				return value;

			int separator1 = 0;
			try
			{
				separator1 = int.Parse(platzhalter);
			}
			catch
			{
				separator1 = -1;
			}

			if (separator1 == -1)
				return string.Empty;


			string separator2 = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator;

			if (value.Length == 0)
				return string.Empty;

			if (value.Length - separator1 < 0)
				return string.Empty;

			value = value.Insert(value.Length - separator1, separator2);

			return value;
		}
		#region Old Substring-Methods
		/// <summary>
		/// Gibt den Teilstring eines Strings vom Startpunkt bis zum Trennsymbol wieder
		/// </summary>
		/// <param name="BarCode"></param>
		/// <param name="PosStart"></param>
		/// <param name="length"></param>
		/// <returns></returns>
		private static string getSubString1(StringBuilder BarCode, int PosStart, out int length)
		{
			length = 0;
			bool bStop = false;
			string wert = string.Empty;

			for (int i = PosStart; i < BarCode.Length; i++)
			{
				if ((byte)BarCode[i] == TRENNSYMBOL)
				{
					bStop = true;
					break;
				}
				else
				{
					length++;
				}

			}
			// The value runs from PosStart, including the AI digits, up to the group separator or
			// the end. The length returned also counts the separator, so the next read starts
			// after it.
			wert = BarCode.ToString(PosStart, length);
			if (bStop)
				length++;


			return wert;
		}
		/// <summary>
		/// Gibt ein Wert eines Barcodes in Abgängigkeit der Definition eines EAN's aus
		/// </summary>
		/// <param name="BarCode"></param>
		/// <param name="PosStart"></param>
		/// <param name="length"></param>
		/// <returns></returns>
		private static string getSubString2(StringBuilder BarCode, int PosStart, ref int length)
		{
			string wert = string.Empty;
			// If the barcode is too short, this returns empty; the caller still advances by the
			// fixed length, and that stops the parse.
			if (BarCode.Length < PosStart + length)
				return wert;

			
			wert = BarCode.ToString(PosStart, length);

			return wert;

		}
		#endregion
		#endregion

		#region Parser
		private static void parse(StringBuilder barcode)
		{
			bool bCancel = false;
			bool bLooping = false;
			int indexStart = 0;

			if (barcode == null)
				return;
			if (barcode.Length == 0)
				return;

			/// Starten der Schleife
			if (barcode.Length > 0)
				bLooping = true;

			int loopCounter = 0;
			while (bLooping)
			{
				// At most 10 AIs are read from one barcode, which also keeps the loop from running
				// forever.
				if (loopCounter >= 10)
				{
					return;
				}
				/// Inhalt eines einzelnen AI's der entsprechenden Liste hinzufügen
				try
				{
					parseString(barcode, ref indexStart, out bCancel);
				}
				catch
				{
					bLooping = false;
				}
				/// wenn barcode.Length <= aktueller Index Indizierung des Strings beenden
				if (barcode.Length <= indexStart)
					bLooping = false;

				/// wenn Operation dropAndCancel ist, neue Suche aussetzen
				if (bCancel)
					bLooping = false;

				loopCounter++;
			}
		}
		/// <summary>
		/// Tries prefixes from the shortest to the longest AI length and takes the first one that
		/// is known. A shorter AI therefore wins over a longer one that starts with the same
		/// characters. If no prefix matches, parsing is cancelled.
		/// </summary>
		private static void parseString(StringBuilder barCode, ref int indexStart, out bool cancel)
		{
			int minLengthAi = getMinAiLaenge();
			int maxLengthAi = getMaxAiLength();
			cancel = false;
			int length = 0;
			

			/// falls mehr als 2 Zeichen in Zeichenkette enthalten sind versuchen 
			/// das 3-Maxlänge-Zeichen in die Liste der zulässigen Identifikator einzureihen
			if (barCode.Length < indexStart + 2)
			{
				cancel = true;
				return;
			}



			bool blFound = false;
			for (int i = minLengthAi; i <= maxLengthAi; i++)
			{
				// Throws when the rest is shorter than i; parse catches this and stops the loop.
				string identifikator = barCode.ToString().Substring(indexStart, i);
				if (IsAIIdentifikator(identifikator))
				{
					blFound = true;
					AiSchemaDetails ai = _aiList[identifikator];
					string wert = string.Empty;
					/// AI's können höchstens die Länge von Typ.Ai, Typ.Bzeichner, Typ.Platzhalter und .Datenlänge haben 
					length = ai.Datenlaenge + ai.BezeichnerLaenge + ai.PlatzhalterLaenge;
					if (ai.VariableDatenlaenge)
					{
						/// Variable Länge; Wert bis Trennsymbol kopieren
						wert = getSubString1(barCode, indexStart, out length);
					}
					else
					{
						/// Fixe Länge; Wert bis Ende der Länge kopieren
						wert = getSubString2(barCode, indexStart, ref length);
					}
					/// IndexStart um die gelesene Länge erhöhen
					indexStart += length;
					if (wert == string.Empty)
						break;

					AiSchemaDetails neu = initAI(ai, wert);
					
					/// EAN's dem Cache hinzufügen
					addAI(neu);

					break;
				}

			}

			if (!blFound)
				cancel = true;


		}

		#region Helper Methods Parser
		/// <summary>
		/// Fügt EAN dem Cache (AIList) hinzu
		/// </summary>
		/// <param name="ean">aktuelles AiSchemaDetails-Objekt, das hinzugefügt werden soll</param>
		static void addAI(AiSchemaDetails ean)
		{
			for (int i = 0; i < AIList.Count; i++)
			{
				if (AIList[i].AI == ean.AI)
				{
					AIList.RemoveAt(i);
					break;
				}
			}
			AIList.Add(ean);
		}
		private static AiSchemaDetails initAI(AiSchemaDetails ai, string wert)
		{
			// Inhalt is everything after the identifier and placeholder. Example: identifier
			// length 4, placeholder 1, "31030001234" gives placeholder "0" and content "001234".
			// The Anbruch part lies inside this content and is not cut from it.
			string datum = wert.Substring(ai.BezeichnerLaenge + ai.PlatzhalterLaenge);
			string platzhalter = "";
			if (ai.PlatzhalterLaenge > 0)
				platzhalter = wert.Substring(ai.BezeichnerLaenge, ai.PlatzhalterLaenge);
			string anbruch = string.Empty;
			if (ai.AnbruchLaenge > 0)
				anbruch = wert.Substring(ai.BezeichnerLaenge + ai.PlatzhalterLaenge, ai.AnbruchLaenge);

			AiSchemaDetails ai2 = new AiSchemaDetails();
			ai2.Aenderbar = ai.Aenderbar;
			ai2.AI = ai.AI;
			ai2.AiSchemaID = ai.AiSchemaID;
			ai2.Anbruch = anbruch;
			ai2.AnbruchLaenge = ai.AnbruchLaenge;
			ai2.BezeichnerLaenge = ai.BezeichnerLaenge;
			ai2.Bezeichnung = ai.Bezeichnung;
			ai2.Cache = ai.Cache;
			ai2.Datenlaenge = ai.Datenlaenge;
			ai2.Format = ai.Format;
			ai2.Inhalt = datum;
			ai2.Kurzbezeichnung = ai.Kurzbezeichnung;
			ai2.Pflichtfeld = ai.Pflichtfeld;
			ai2.Platzhalter = platzhalter;
			ai2.PlatzhalterLaenge = ai.PlatzhalterLaenge;
			ai2.Typ = ai.Typ;
			ai2.VariableDatenlaenge = ai.VariableDatenlaenge;
			return ai2;

		}
		#endregion


		#endregion
	}
}
