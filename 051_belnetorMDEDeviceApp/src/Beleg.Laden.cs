/*
 * Loads a document (Beleg) with its positions and reference tables from the database, and handles
 * document-level actions on the device: deleting positions with pallet cascades, renumbering
 * display indexes, and choosing the recipient, production order ID and memo. ReadBeleg is the
 * entry point for loading. It fetches one DataSet through GetBeleg, fills the header with
 * InitBeleg, and then lets the LoadBelegPosition* methods take their tables from that DataSet,
 * except the pallet references, which are always queried again. The deletion methods use the main
 * position list when ResourcePosition is null and its sub-position list otherwise. They pass a
 * position's Index as its list position, and RefreshAnzeigeIndex keeps the two in step.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlServerCe;

using belnetor.MDE.Shared;

namespace belnetor.MDE.Device.App
{
    public partial class Beleg
    {
        #region Public Methods

        /// <summary>
        /// Deletes the position shown at anzeigeIndex. If the index is past the end of the active
        /// list, nothing happens. Pallet positions are handled by the document type's
        /// PalInPalWirkung and IstMischpaletteAufloesen settings. Value 3 with a non-2 resolve
        /// setting also triggers a cascade through deleteBelegPosition, which removes the positions
        /// tied to the same shipping unit.
        /// </summary>
        public void DeleteBelegPositionen(int anzeigeIndex)
        {
            BelegPosition bp = null;

            // Without a ResourcePosition the main list is used; otherwise the index refers to the
            // resource's sub-position list.
            if (ResourcePosition == null)
            {
                if (anzeigeIndex >= BelPosList.Count) return;
                bp = BelPosList[anzeigeIndex];
            }
            else
            {
                if (anzeigeIndex >= ResourcePosition.BelPosSubPosListe.Count) return;
                bp = ResourcePosition.BelPosSubPosListe[anzeigeIndex];
            }

            // Die Positionen im SQLce sind zu löschen: 
            if (bp.TmpMDEGescanntePositionen != null && this._dbManager.Konfiguration.Settings.Online == true)
                bp.TmpMDEGescanntePositionen.Delete();

            // Die Positionseinträge bzw. der gesamte Palleteninhalt sollen gelöscht werden
            if (bp.Palette != null && this.Belegart.PalInPalWirkung != 3)
            {
                // Any pallet effect other than 3 removes only the selected position, with no
                // cascade.
                DeleteBelegPosition(anzeigeIndex);
                return;
            }

            // Pallet effect 3 marks a collected pallet. It is either deleted as one block or
            // emptied together with the positions booked on it.
            if (bp.Palette != null && this.Belegart.PalInPalWirkung == 3)
            {
                // gebuchte Sammelpallette ohne Aufloesung, kann dann nur am Stueck geloescht werden
                if (this.Belegart.IstMischpaletteAufloesen == 2)
                {
                    DeleteBelegPosition(anzeigeIndex);
                    return;
                }

                // Nur den Inhalt der Sammelpallette wegnehmen, der entstandene Palleteneintrag bleibt nicht erhalten 
                long wegenRekursionLöschenVersandeinheit = bp.GescanntMitVersandeinheit;
                // Both values are copied before DeleteBelegPosition runs, so the cascade below can
                // still use them after the position itself is gone.
                short wegenRekursionLöschenBelegjahr = bp.GescanntMitBelegjahr;

                // Danach erst die Versandeinheit mit den ganzen Mengen löschen. 
                DeleteBelegPosition(anzeigeIndex);

                // Nur lokal gebuchte Versandeinheit wieder löschen
                if (wegenRekursionLöschenVersandeinheit != 0 && wegenRekursionLöschenBelegjahr != 0)
                {
                    // The cascade only uses the scanned-with unit when both unit and year are
                    // non-zero. For example, unit 500 with year 0 fails this test and falls
                    // through to the pallet's own unit below.
                    deleteBelegPosition(wegenRekursionLöschenVersandeinheit, wegenRekursionLöschenBelegjahr);
                    return;
                }

                // Wenn die Sammelpallette schon in der Liste der gescannten Paletten steht, 
                // dann sollen die dazu gehörenden gescannten Positionen und Paletten gelöscht werden.
                deleteBelegPosition(bp.Palette.Versandeinheit, bp.Palette.BelegJahr);
            }
            else
            {
                // Positions without a pallet are removed singly, as in the non-3 case.
                DeleteBelegPosition(anzeigeIndex);
            }
        }

        /// <summary>
        /// Deletes every position in the active list that belongs to the given shipping unit. This
        /// covers two cases: positions scanned with that unit and year, and pallet positions whose
        /// own unit matches but which carry no scanned-with unit or year. After each deletion the
        /// method calls itself, so the list is scanned again from the first entry before the
        /// current loop goes on.
        /// </summary>
        private void deleteBelegPosition(long gescanntMitVersandeinheit, short gescanntMitBelegjahr)
        {
            // Die Positionen, die mit einer bestimmten Versandeinheit gebucht wurden, sollen auch gelöscht werden 
            BelegPosition belPos = null;

            if (ResourcePosition == null)
            {
                for (int i = 0; i < BelPosList.Count; i++)
                {
                    belPos = BelPosList[i];
                    if (belPos.Palette != null && belPos.GescanntMitVersandeinheit == gescanntMitVersandeinheit && belPos.GescanntMitBelegjahr == gescanntMitBelegjahr)
                    {
                        // The position's Index is passed as the list position, which assumes
                        // RefreshAnzeigeIndex has kept Index equal to the entry's place in the
                        // list.
                        DeleteBelegPosition(belPos.Index);
                        // The recursive call rescans with the same unit and year, so further
                        // matches are found even after the list has changed.
                        deleteBelegPosition(gescanntMitVersandeinheit, gescanntMitBelegjahr);
                    }
                    // z.B. aus Sammelversandeinheit gelöscht (mit der Versandeinheit selbst hat sie ja nichts zu tun, deshalb ist diese auch am Beleg nicht vorhanden, bzw nicht in der Liste) und
                    // jetzt will man die Versandeinheit löschen => die dazugehörigen Positionen löschen, da Versandeinheit nicht mehr vorhanden!
                    else if (belPos.Palette != null && belPos.Palette.Versandeinheit == gescanntMitVersandeinheit && belPos.GescanntMitVersandeinheit == 0 && belPos.GescanntMitBelegjahr == 0)
                    {
                        // This case catches a pallet that was itself scanned as the unit and not
                        // booked with another unit, for example after its contents were removed
                        // from a collected pallet.
                        DeleteBelegPosition(belPos.Index);
                        deleteBelegPosition(gescanntMitVersandeinheit, gescanntMitBelegjahr);
                    }
                }


            }
            else
            {
                // Same two matching rules as above, applied to the resource's sub-positions.
                for (int i = 0; i < ResourcePosition.BelPosSubPosListe.Count; i++)
                {
                    belPos = ResourcePosition.BelPosSubPosListe[i];
                    if (belPos.Palette != null && belPos.GescanntMitVersandeinheit == gescanntMitVersandeinheit && belPos.GescanntMitBelegjahr == gescanntMitBelegjahr)
                    {
                        DeleteBelegPosition(belPos.Index);
                        deleteBelegPosition(gescanntMitVersandeinheit, gescanntMitBelegjahr);
                    }
                    // z.B. aus Sammelversandeinheit gelöscht (mit der Versandeinheit selbst hat sie ja nichts zu tun, deshalb ist diese auch am Beleg nicht vorhanden, bzw nicht in der Liste) und
                    // jetzt will man die Versandeinheit löschen => die dazugehörigen Positionen löschen, da Versandeinheit nicht mehr vorhanden!
                    else if (belPos.Palette != null && belPos.Palette.Versandeinheit == gescanntMitVersandeinheit && belPos.GescanntMitVersandeinheit == 0 && belPos.GescanntMitBelegjahr == 0)
                    {
                        DeleteBelegPosition(belPos.Index);
                        deleteBelegPosition(gescanntMitVersandeinheit, gescanntMitBelegjahr);
                    }
                }
            }
        }

        /// <summary>
        /// Renumbers Index to 0..n-1 in the main list and, if present, in the resource sub-list.
        /// This lets callers use Index as a list position again after insertions or deletions.
        /// </summary>
        public void RefreshAnzeigeIndex()
        {
            BelegPosition bp;

            for (int i = 0; i < BelPosList.Count; i++)
            {
                bp = BelPosList[i];
                bp.Index = i;
            }

            if (ResourcePosition != null && ResourcePosition.BelPosSubPosListe.Count > 0)
            {
                for (int j = 0; j < ResourcePosition.BelPosSubPosListe.Count; j++)
                {
                    bp = ResourcePosition.BelPosSubPosListe[j];
                    bp.Index = j;
                }
            }
        }

        /// <summary>
        /// Sets the recipient and returns false when no recipient could be chosen. The order is:
        /// the device default, then the document type default, then a search dialog for purchase
        /// (EK) or sales (VK) documents, then a count list choice for inventories with a recipient,
        /// and finally a general address dialog. The first non-empty default wins, and no dialog is
        /// shown in that case.
        /// </summary>
        public bool SetEmpfaenger()
        {
            string searchString;
            string empfaengerBez;
            string empfaengerILN;

            int faBelID = 0;
            int zaehllisteID = 0;
            bool functionReturnValue = true;

            // 1. Defaultwert aus globaler Einstellung "DefaultEmpfaenger"
            // 2. Defaultwert aus Belegart
            // 3. Wenn EK- bzw. VK-Beleg jeweils Firmensuchdialog aufrufen wenn einer der beiden Werte leer ist
            // 4. Ansonsten AB-Adressendialog aufrufen 

            if (_mdeGeraet.DefaultEmpfaenger != "")
                Empfaenger = _mdeGeraet.DefaultEmpfaenger;
            else if (Belegart.DefaultEmpfaenger != "")
                Empfaenger = Belegart.DefaultEmpfaenger;
            else if (Belegart.IstEKBeleg == true)
            {
                // The search text comes from the string table. The dialog returns the name, the
                // ILN and a production order ID, and the ILN is not used here.
                searchString = Strings.String("*", 47).String;
                GetEmpfaenger(searchString, out empfaengerBez, out empfaengerILN, out faBelID);
                Empfaenger = empfaengerBez;
                // FaBelID is taken from the dialog even when no recipient was chosen.
                this.FaBelID = faBelID;
                if (empfaengerBez == "")
                    functionReturnValue = false;
            }
            else if (Belegart.IstVKBeleg == true)
            {
                searchString = Strings.String("*", 48).String;
                GetEmpfaenger(searchString, out empfaengerBez, out empfaengerILN, out faBelID);
                Empfaenger = empfaengerBez;
                this.FaBelID = faBelID;
                if (empfaengerBez == "")
                    functionReturnValue = false;
            }
            else if (Belegart.IstInventur && Belegart.MitEmpfaenger)
            {
                // If the recipient already holds a number, it is treated as a count list ID. For
                // example "17" loads inventory document 17, and the method returns true without a
                // dialog.
                if (!string.IsNullOrEmpty(Empfaenger) && Tools.IsNumber(Empfaenger))
                {
                    int zaehllisteId = Int32.Parse(Empfaenger);
                    KHKIVBeleg.LoadIVBeleg(zaehllisteId);
                }
                else
                {
                    // Otherwise the user picks a count list. Its ID is stored as text, so a
                    // cancelled choice stores "0" and returns false.
                    zaehllisteID = GetKHKIVBelegeZaehllisteIDDialog();
                    empfaengerBez = zaehllisteID.ToString();
                    Empfaenger = empfaengerBez;
                    if (zaehllisteID == 0)
                    {
                        functionReturnValue = false;
                    }
                }
              
            }
            else
            {
                // This is the fallback for all other document types, with the same rules as the EK
                // and VK branches.
                searchString = Strings.String("*", 49).String;
                GetEmpfaenger(searchString, out empfaengerBez, out empfaengerILN, out faBelID);
                Empfaenger = empfaengerBez;
                this.FaBelID = faBelID;
                if (empfaengerBez == "")
                    functionReturnValue = false;
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Stores the production order ID from the selection. A result of 0 is still stored but
        /// makes the method return false.
        /// </summary>
        public bool SetFertigungsauftragID()
        {
            bool resultIsOK = true;
            int faBelID = GetFertigungsauftragID();
            if (faBelID == 0)
            {
                resultIsOK = false;
            }
            this.FaBelID = faBelID;
            return resultIsOK;

        }

        /// <summary>
        /// Shows the memo editor pre-filled with the current memo. Only OK replaces the memo,
        /// trimmed of surrounding whitespace; any other result keeps the old text.
        /// </summary>
        public void OpenMemoDialog()
        {
            frmMemo frmMe = new frmMemo();
            frmMe.txtMemo.Text = this.Memo;
            frmMe.ShowDialog();
            if (frmMe.DialogResult == DialogResult.OK)
            {
                this.Memo = frmMe.txtMemo.Text.Trim();
            }
        }
        #endregion

        #region database functions

        /// <summary>
        /// Runs the stored procedure for one document, filtered by client, machine, session and
        /// document ID.
        /// </summary>
        public DataSet GetBeleg(string MachineID, int SessionID, Int64 BelID)
        {
            // Parameter
            List<SqlParameter> spList = new List<SqlParameter>();

            SqlParameter spMandant = new SqlParameter("@Mandant", SqlDbType.SmallInt);
            spMandant.Value = this._mandant.MandantID;
            spList.Add(spMandant);

            SqlParameter spMachineID = new SqlParameter("@MachineID", SqlDbType.VarChar);
            spMachineID.Value = MachineID;
            spList.Add(spMachineID);

            SqlParameter spSessionID = new SqlParameter("@SessionID", SqlDbType.Int);
            spSessionID.Value = SessionID;
            spList.Add(spSessionID);

            SqlParameter spMdeBelID = new SqlParameter("@MdeBelID", SqlDbType.BigInt);
            spMdeBelID.Value = BelID;
            spList.Add(spMdeBelID);

            // A null DataSet is passed on to the caller, and ReadBeleg treats it as "not found".
            DataSet ds = this._dbManager.ExecuteProcedure("obvetorMDEsp_GetBeleg", spList);

            if (ds != null)
            {
                // The procedure is expected to return six result sets in this order. They are
                // renamed by position so the Load* methods can later find them by name.
                ds.Tables[0].TableName = "obvetorMdeBelege";
                ds.Tables[1].TableName = "obvetorMdeBelegePositionen";
                ds.Tables[2].TableName = "obvetorMdeBelegePositionenReferenz";
                ds.Tables[3].TableName = "obvetorMdeBelegePositionenReferenzCh";
                ds.Tables[4].TableName = "obvetorMdeBelegePositionenReferenzSn";
                ds.Tables[5].TableName = "obvetorMdeBelegePositionenReferenzPal";
            }

            return ds;
        }

        /// <summary>
        /// Loads a document from the database into this object and returns IsInitialize. It returns
        /// false early when there is no DataSet, no header table or no header row. Header errors
        /// show a message and reset the object. Position errors are handled only for
        /// ArgumentNullException and ErrorCollection; any other exception from the second block is
        /// passed to the caller.
        /// </summary>
        public virtual bool ReadBeleg(string MachineID, int SessionID, Int64 BelID)
        {
            // Status zurücksetzen
            Tools.SystemIdleTimerReset();
            // Reset comes before loading so no data from a previous document remains if loading
            // stops part way.
            Reset();

            try
            {
                // The DataSet is kept in a field. While it is set, the LoadBelegPosition* methods
                // read from it instead of querying the database.
                this.dsBelegDataSource = GetBeleg(MachineID, SessionID, BelID);

                if (dsBelegDataSource == null)
                {
                    return false;
                }

                DataTable dtBeleg = this.dsBelegDataSource.Tables["obvetorMdeBelege"];

                if (dtBeleg == null)
                {
                    return false;
                }
                if (dtBeleg.Rows.Count == 0)
                {
                    return false;
                }

                // Only the first header row is used.
                DataRow dr = dtBeleg.Rows[0];

                // SessionID, MachineID, MdeBelID and later RowGuid are cast without a DBNull
                // check. A null in any of them throws and ends in the catch below.
                int sessionID = (int)dr["SessionID"];
                string machineID = (string)dr["MachineID"];
                long mdeBelID = (Int64)dr["MdeBelID"];
                // An empty document type code is passed on as "", and GetBelegart resolves it.
                Belegart mdeBelegkennzeichen = this._belegArten.GetBelegart(dr["MdeBelegkennzeichen"] == DBNull.Value ? "" : (string)dr["MdeBelegkennzeichen"]);
                string belegkennzeichen = dr["Belegkennzeichen"] == DBNull.Value ? "" : (string)dr["Belegkennzeichen"];
                string belegart = dr["Belegart"] == DBNull.Value ? "" : (string)dr["Belegart"];
                string _empfaenger = dr["Empfaenger"] == DBNull.Value ? "" : (string)dr["Empfaenger"];
                int vorgangID = dr["VorgangID"] == DBNull.Value ? 0 : (int)dr["VorgangID"];
                string mdeErfasser = dr["MdeErfasser"] == DBNull.Value ? "" : (string)dr["MdeErfasser"];
                // Flag columns are read as Int16, with 0 when null, and converted by
                // KHKBooleanToBool.
                bool istVerarbeitet = Tools.KHKBooleanToBool((dr["IstVerarbeitet"] == DBNull.Value ? (Int16)0 : (Int16)dr["IstVerarbeitet"]));
                bool istSollBeleg = Tools.KHKBooleanToBool((dr["IstSollBeleg"] == DBNull.Value ? (Int16)0 : (Int16)dr["IstSollBeleg"]));
                string transporteinheit = dr["Transporteinheit"] == DBNull.Value ? "" : (string)dr["Transporteinheit"];
                string referenznummer = dr["Referenznummer"] == DBNull.Value ? "" : (string)dr["Referenznummer"];
                int referenzBelID = dr["ReferenzBelID"] == DBNull.Value ? 0 : (int)dr["ReferenzBelID"];
                string empfaengerILN = dr["EmpfaengerILN"] == DBNull.Value ? "" : (string)dr["EmpfaengerILN"];
                string bestellnummer = dr["Bestellnummer"] == DBNull.Value ? "" : (string)dr["Bestellnummer"];
                string inBearbeitung = dr["InBearbeitung"] == DBNull.Value ? "" : (string)dr["InBearbeitung"];
                // A null date becomes the default DateTime value rather than null.
                DateTime liefertermin = dr["Liefertermin"] == DBNull.Value ? new DateTime() : (DateTime)dr["Liefertermin"];
                string projektnummer = dr["Projektnummer"] == DBNull.Value ? "" : (string)dr["Projektnummer"];
                string projektMatchcode = dr["ProjektMatchcode"] == DBNull.Value ? "" : (string)dr["ProjektMatchcode"];
                DateTime endtermin = dr["Endtermin"] == DBNull.Value ? new DateTime() : (DateTime)dr["Endtermin"];
                int faBelID = dr["FaBelID"] == DBNull.Value ? 0 : (int)dr["FaBelID"];

                string Kostenstelle = dr["Kostenstelle"] == DBNull.Value ? "" : (string)dr["Kostenstelle"];
                string Kostentraeger = dr["Kostentraeger"] == DBNull.Value ? "" : (string)dr["Kostentraeger"];
                bool istSammelbeleg = Tools.KHKBooleanToBool((dr["IstSammelbeleg"] == DBNull.Value ? (Int16)0 : (Int16)dr["IstSammelbeleg"]));

                string _ReferenzTyp = dr["ReferenzTyp"] == DBNull.Value ? "" : (string)dr["ReferenzTyp"];

                int _farbeID = dr["FarbeID"] == DBNull.Value ? 0 : (int)dr["FarbeID"];

                string matchcode = dr["Matchcode"] == DBNull.Value ? "" : (string)dr["Matchcode"];

                int defaultZiellagerplatzID = dr["DefaultZiellagerplatzID"] == DBNull.Value ? 0 : (int)dr["DefaultZiellagerplatzID"];

                string memo = dr["Memo"] == DBNull.Value ? "" : (string)dr["Memo"];
                short scanModus = dr["ScanModus"] == DBNull.Value ? (Int16)0 : (Int16)dr["ScanModus"];


                InitBeleg(sessionID,
                            machineID,
                            mdeBelID,
                            mdeBelegkennzeichen,
                            belegkennzeichen,
                            belegart,
                            _empfaenger,
                            vorgangID,
                            mdeErfasser,
                            istVerarbeitet,
                            istSollBeleg,
                            transporteinheit,
                            referenznummer,
                            referenzBelID,
                            empfaengerILN,
                            bestellnummer,
                            inBearbeitung,
                            liefertermin,
                            projektnummer,
                            projektMatchcode,
                            endtermin,
                            faBelID,
                            Kostenstelle,
                            Kostentraeger,
                            istSammelbeleg,
                            _ReferenzTyp,
                            _farbeID,
                            matchcode,
                            defaultZiellagerplatzID,
                            memo,
                            scanModus
                            ); 


                // Besondere Status des Belegs
                this.SperrStatus = (dr["SperrStatus"] == DBNull.Value ? (Int16)0 : (Int16)dr["SperrStatus"]);

                // SaveZulassig is cleared after loading, so a freshly read document starts in the
                // not-savable state.
                RowGuid = (Guid)dr["RowGuid"];
                SaveZulassig = false;

                // Parken- und Wiederaufruf-Informationen setzen:
                ParkenMachineID = (string)dr["MachineID"];
                // The park and recall keys are taken again from the same row, so they match the
                // header just read.
                ParkenSessionID = (int)dr["SessionID"];
                ParkenMdeBelID = (Int64)dr["MdeBelID"];

                // User fields are filled last, after InitBeleg has set up the document.
                SetBelegUserFeldes(dr);
            }
            catch (System.Exception ex)
            {
                // The message text is built from message number 5036, with the table name put in
                // for the placeholder and the function name and exception text appended.
                string s = Messages.MeldungString(5036);
                s = s.Replace("{0}", "obvetorMDEBelege");
                s = s + "\nFunktion - ReadBeleg(MachineID,SessionID,BelID)";
                s = s + "\n" + ex.Message;
                System.Windows.Forms.MessageBox.Show(s, _tools.AppName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1);
                this.Reset();
                // After Reset the result is whatever IsInitialize then reports.
                return IsInitialize;
            }

            //Belegpositionen aus der MDE nachladen
            try
            {
                // The first four loaders take their tables from the DataSet set above. The pallet
                // loader always queries the database.
                LoadBelegPositionen(MachineID, SessionID, BelID);
                LoadBelegPositionReferenzes(MachineID, SessionID, BelID);
                LoadBelegPositionReferenzesCH(MachineID, SessionID, BelID);
                LoadBelegPositionReferenzesSN(MachineID, SessionID, BelID);
                LoadBelegPositionReferenzesPal(MachineID, SessionID, BelID);
            }
            catch (System.ArgumentNullException ae)
            {
                //Kein Objekt für obvetorMDEBelegePositionen
                string s = Strings.String("*", 26).String;
                // The message is built from two string-table entries followed by the function name
                // and exception text.
                s = s + " " + Strings.String("*", 23).String + "!";
                s = s + "\nFunktion - ReadBeleg(MachineID,SessionID,BelID)";
                s = s + "\n" + ae.Message;
                MessageBox.Show(s, _tools.AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                this.Reset();
            }
            catch (ErrorCollection ec)
            {
                // Only the first error in the collection is reported to the user.
                ErrorCollection.ErrorItem ei = (ErrorCollection.ErrorItem)ec.ErrList[0];
                int errorNumber = ei.Number;
                string className = ei.Description;
                string functionName = ei.Source;
                Messages.ZeigeMeldung(errorNumber, functionName);
                this.Reset();
            }
            // The result depends on IsInitialize, which is not set in this method.
            return IsInitialize;
        }

        /// <summary>
        /// Copies the document's user field values from the header row into UserFeldes. It does
        /// nothing when there are no user fields, and it skips fields that have no matching column.
        /// </summary>
        private void SetBelegUserFeldes(DataRow dr)
        {
            if (this.UserFeldes == null)
            {
                return;
            }

            if (this.UserFeldes.FieldsList.Count == 0)
            {
                return;
            }

            for (int i = 0; i < this.UserFeldes.FieldsList.Count; i++)
            {
                UserFeldes.UserField uf = (UserFeldes.UserField)this.UserFeldes.FieldsList[i];
                // The capture start and end fields are skipped, so the values already held for
                // them are not overwritten.
                if (uf.Name == "USER_MdeErfassungBeginn" || uf.Name == "USER_MdeErfassungEnde")
                    continue;

                if (dr.Table.Columns.Contains(uf.Name) == true)
                {
                    // DBNull is turned into null, so callers see a missing value as null.
                    uf.Value = (dr[uf.Name] == DBNull.Value ? null : dr[uf.Name]);
                }
            }
        }

        /// <summary>
        /// Fills a position's extra display text and user fields from its data row. The display
        /// column is named by the document type setting, and nothing is set when that setting is
        /// empty or the column is missing.
        /// </summary>
        private void SetPositionUserFeldes(DataRow drPosition, BelegPosition pos)
        {
            //vom obvetorPosition BelegPosition.BelegPositionFeldAnzeigeUnterBezeichnung2 belegen
            string temp = Belegart.BelegPositionFeldAnzeigeUnterBezeichnung2;
            if (temp != string.Empty && drPosition.Table.Columns.Contains(temp))
            {
                try
                {
                    // A null column gives an empty string, and any error while reading or
                    // converting also falls back to empty.
                    string tempValue = drPosition.IsNull(temp) ? string.Empty : drPosition[temp].ToString();
                    pos.BelegPositionFeldAnzeigeUnterBezeichnung2 = tempValue;
                }
                catch
                {
                    pos.BelegPositionFeldAnzeigeUnterBezeichnung2 = string.Empty;
                }
            }


            if (pos.UserFeldes == null)
            {
                return;
            }

            if (pos.UserFeldes.FieldsList.Count == 0)
            {
                return;
            }
            for (int i = 0; i < pos.UserFeldes.FieldsList.Count; i++)
            {
                UserFeldes.UserField uf = (UserFeldes.UserField)pos.UserFeldes.FieldsList[i];

                // The capture start and end fields are skipped, as for the header.
                if (uf.Name == "USER_MdeErfassungBeginn" || uf.Name == "USER_MdeErfassungEnde")
                    continue;

                if (drPosition.Table.Columns.Contains(uf.Name))
                {
                    // Unlike the header version, DBNull is copied as it is and not turned into
                    // null.
                    uf.Value = drPosition[uf.Name];
                }
            }
        }

        /// <summary>
        /// Provides the position table. When a DataSet from GetBeleg is present, its table is used
        /// and no query runs. Otherwise the positions of this client, machine, session and document
        /// are read, ordered by MdeBelPosID.
        /// </summary>
        public void LoadBelegPositionen(string MachineID, int SessionID, Int64 BelID)
        {
            StringBuilder sb = new StringBuilder();
            string where = string.Empty;

            if (this.dsBelegDataSource != null)
            {
                this.dtBelegePositionen = this.dsBelegDataSource.Tables["obvetorMdeBelegePositionen"];
                return;
            }

            where = "	WHERE abaMdeBelegePositionen.Mandant = " + this.MandantID.ToString() +
                " AND abaMdeBelegePositionen.MachineID = " + Tools.Str2Sql(MachineID) +
                " AND abaMdeBelegePositionen.SessionID = " + SessionID.ToString() +
                " AND abaMdeBelegePositionen.MdeBelID = " + BelID.ToString();

            sb.Append("SELECT * FROM abaMdeBelegePositionen");
            sb.Append(where);
            sb.Append(" ORDER BY MdeBelPosID");

            Tools.SystemIdleTimerReset();
            // The wait cursor is shown only around the query and reset afterwards.
            Cursor.Current = Cursors.WaitCursor;

            this.dtBelegePositionen = this._dbManager.GetDataTable(sb.ToString(), "obvetorMdeBelegePositionen");

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Provides the position reference table, either from the DataSet or by query.
        /// </summary>
        private void LoadBelegPositionReferenzes(string MachineID, int SessionID, Int64 BelID)
        {
            if (this.dsBelegDataSource != null)
            {
                // The DataSet table is looked up by the name GetBeleg gave it.
                this.dtBelegePositionenReferenz = this.dsBelegDataSource.Tables["obvetorMdeBelegePositionenReferenz"];
                return;
            }

            string sql = "SELECT * " +
            "FROM abaMdeBelegePositionenReferenz " +
                "WHERE Mandant = " + MandantID.ToString() + " AND MachineID = " + Tools.Str2Sql(MachineID) + " AND SessionID = " + SessionID.ToString() + " AND MdeBelID = " + MdeBelID.ToString();

            Tools.SystemIdleTimerReset();
            Cursor.Current = Cursors.WaitCursor;

            this.dtBelegePositionenReferenz = this._dbManager.GetDataTable(sql, "obvetorMdeBelegePositionenReferenz");

            Cursor.Current = Cursors.Default;
        }

        private void LoadBelegPositionReferenzesCH(string MachineID, int SessionID, Int64 BelID)
        {
            if (this.dsBelegDataSource != null)
            {
                // The name here differs from the one GetBeleg set only in letter case.
                // DataTableCollection accepts this as long as no second table differs only in
                // case.
                this.dtBelegePositionenReferenzCh = this.dsBelegDataSource.Tables["obvetorMdeBelegePositionenReferenzCH"];
                return;
            }

            string sql = "SELECT * " +
           "FROM abaMdeBelegePositionenReferenzCH " +
               "WHERE Mandant = " + MandantID.ToString() + " AND MachineID = " + Tools.Str2Sql(MachineID) + " AND SessionID = " + SessionID.ToString() + " AND MdeBelID = " + MdeBelID.ToString();

            Tools.SystemIdleTimerReset();
            Cursor.Current = Cursors.WaitCursor;

            this.dtBelegePositionenReferenzCh = this._dbManager.GetDataTable(sql, "obvetorMdeBelegePositionenReferenzCh");

            Cursor.Current = Cursors.Default;
        }

        private void LoadBelegPositionReferenzesSN(string MachineID, int SessionID, Int64 BelID)
        {
            if (this.dsBelegDataSource != null)
            {
                // The lookup name again differs from GetBeleg's name only in letter case.
                this.dtBelegePositionenReferenzSn = this.dsBelegDataSource.Tables["obvetorMdeBelegePositionenReferenzSN"];
                return;
            }

            string sql = "SELECT * " +
           "FROM abaMdeBelegePositionenReferenzSN " +
               "WHERE Mandant = " + MandantID.ToString() + " AND MachineID = " + Tools.Str2Sql(MachineID) + " AND SessionID = " + SessionID.ToString() + " AND MdeBelID = " + MdeBelID.ToString();

            Tools.SystemIdleTimerReset();
            Cursor.Current = Cursors.WaitCursor;

            this.dtBelegePositionenReferenzSn = this._dbManager.GetDataTable(sql, "obvetorMdeBelegePositionenReferenzSN");

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Loads the pallet references. Unlike the other loaders it ignores the DataSet and always
        /// queries. Rows are sorted by GescanntMitVersandeinheit and then MdeBelPosPalID, so
        /// positions booked with the same shipping unit come out together.
        /// </summary>
        private void LoadBelegPositionReferenzesPal(string MachineID, int SessionID, Int64 BelID)
        {
            string sql;
            // With traceability enabled, each row also gets the pallet's storage place ID and
            // short name. The left joins keep references that have no pallet or place, with nulls
            // in those columns.
            if (this._dbManager.MitRueckverfolgbarkeit == true)
            {
                sql = "SELECT abaMdeBelegePositionenReferenzPal.*, KHKLagerplaetze.PlatzID,KHKLagerplaetze.Kurzbezeichnung " +
                        " FROM abaMdeBelegePositionenReferenzPal " +
                        " LEFT JOIN abaPaletten ON " +
                        " (abaMdeBelegePositionenReferenzPal.Versandeinheit = abaPaletten.Versandeinheit " +
                        " AND abaMdeBelegePositionenReferenzPal.Mandant = abaPaletten.Mandant) " +
                        " LEFT JOIN KHKLagerplaetze ON " +
                        " (abaPaletten.LagerplatzID = KHKLagerplaetze.PlatzID " +
                        " AND abaPaletten.Mandant = KHKLagerplaetze.Mandant) " +
                        " WHERE abaMdeBelegePositionenReferenzPal.Mandant = " + MandantID.ToString() + " AND abaMdeBelegePositionenReferenzPal.MachineID = " + Tools.Str2Sql(MachineID) + " AND abaMdeBelegePositionenReferenzPal.SessionID = " + SessionID.ToString() + " AND abaMdeBelegePositionenReferenzPal.MdeBelID = " + MdeBelID.ToString() + " " +
                        " ORDER BY abaMdeBelegePositionenReferenzPal.GescanntMitVersandeinheit, abaMdeBelegePositionenReferenzPal.MdeBelPosPalID ";
            }
            else
            {
                // Without traceability only the reference columns are read, with the same filter
                // and sort order.
                sql = "SELECT * " +
                "FROM abaMdeBelegePositionenReferenzPal " +
                    "WHERE Mandant = " + MandantID.ToString() + " AND MachineID = " + Tools.Str2Sql(MachineID) + " AND SessionID = " + SessionID.ToString() + " AND MdeBelID = " + MdeBelID.ToString() + " " +
                    "ORDER BY GescanntMitVersandeinheit, MdeBelPosPalID";
            }

            Tools.SystemIdleTimerReset();
            Cursor.Current = Cursors.WaitCursor;

            this.dtBelegePositionenReferenzPal = this._dbManager.GetDataTable(sql, "obvetorMdeBelegePositionenReferenzPal");

            Cursor.Current = Cursors.Default;
        }
        #endregion

    }
}
