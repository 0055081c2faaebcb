/*
 * Keeps the property settings of one client in memory and looks them up by ID and area code.
 * LoadEigenschaften reads the rows for the client and for client 0, with client-specific rows
 * first, into a new list, and keeps only entries that report themselves initialised.
 * GetEigenschaft returns the first entry with the right ID whose area fits, or a new empty
 * Eigenschaft. Load errors are rethrown with message 5028, with the table name and the original
 * message put in its place holder.
 */
namespace belnetor.MDE.Device.App {
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using Microsoft.WindowsCE.Forms;

public class Eigenschaften {
	
	DBManager _dbManager;
	short _mandantID;
	public List<Eigenschaft> List = new List<Eigenschaft>();

	public Eigenschaften(DBManager dbManager, short mandantID) {
		_dbManager = dbManager;
		_mandantID = mandantID;
	}

	/// <summary>
	/// Because the list is sorted by client in descending order, a client-specific entry wins over
	/// a client-0 entry with the same ID. An area fits when it is "*", equals the upper-cased code,
	/// contains the code and no star, or contains a star but not the code.
	/// </summary>
	public Eigenschaft GetEigenschaft(int eigenschaftID, string kennzeichen) {
		Eigenschaft eig = new Eigenschaft();
		kennzeichen = kennzeichen.ToUpper();
		for (int x=0;x<List.Count;x++) {
			if (List[x].EigenschaftID == eigenschaftID && List[x].Bereich == "*") {
				eig = List[x];
				break;
			} else if (List[x].EigenschaftID == eigenschaftID && List[x].Bereich == kennzeichen) {
				eig = List[x];
				break;
			} else if (List[x].EigenschaftID == eigenschaftID && List[x].Bereich.IndexOf("*") == -1 && List[x].Bereich.IndexOf(kennzeichen) != -1) {
				eig = List[x];
				break;
			} else if (List[x].EigenschaftID == eigenschaftID && List[x].Bereich.IndexOf("*") != -1 && List[x].Bereich.IndexOf(kennzeichen) == -1) {
				eig = List[x];
				break;
			}
		}
		return eig;
	}

	public void LoadEigenschaften() {
		string sql = "SELECT Mandant,Typ,Eigenschaft,Bereich,Bezeichnung,Wert,Datentyp,Cache FROM abaEigenschaften " +
			" WHERE Mandant = " + _mandantID.ToString() + " OR Mandant = 0" +
			" ORDER BY Mandant DESC, Eigenschaft";
		loadEigenschaften(sql);
	}

	private void loadEigenschaften(string sql) {
		// The list is replaced before reading, so a failed load leaves it empty or holding only
		// the rows read so far.
		List = new List<Eigenschaft>();
		try {
			using (SqlCeDataReader dr = _dbManager.ExecuteReader(sql)) {
				while (dr.Read()) {
					int eigenschaftID = (int)dr["Eigenschaft"];
					Eigenschaft eig = new Eigenschaft(dr);
					if (eig.IsInitialize) {
						List.Add(eig);
					}
				}
				if (dr.IsClosed == false) dr.Close();
			}
		} catch (Exception ex) {
			string mes = Messages.MeldungString(5028);
			mes = Tools.ChangeKHKSeparotorSymbol(mes);
			throw new Exception(mes.Replace("{0}","abaEigenschaften \n" + ex.Message));
		}
	}
}
}
