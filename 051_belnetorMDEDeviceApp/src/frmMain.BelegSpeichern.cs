/*
 * Saves the current document (Beleg) from the main form. speichere_Beleg runs a fixed chain of
 * checks and dialogs: memo, transport unit, target serial numbers, production order ID, user
 * fields and target storage location. Any of these can cancel the save before data is written. It
 * then validates every position, settles the print/close state for target (Soll) documents, and
 * writes the whole session inside one local SQL CE transaction that is either committed or rolled
 * back. The helper methods share state through _session.aktuellerBeleg, _aktuelleBelegPosition,
 * the static Beleg.BelegErrors list and the Log ID. Note that aktualisierenBelegLP returns true to
 * mean "abort".
 */
using System;
using System.Windows.Forms;
using System.Data.SqlServerCe;
using System.Collections.Generic;

namespace belnetor.MDE.Device.App
{
	public partial class frmMain : System.Windows.Forms.Form
	{
		/// <summary>
		/// Returns true only when every step passed and the transaction was committed. When
		/// istBearbeitet is not null, it overrides the print decision for target documents. Only an
		/// explicit false in mitSollRestMengePruefung skips the remaining-quantity check; null or
		/// true both run it.
		/// </summary>
		private bool speichere_Beleg(bool? istBearbeitet, bool? mitSollRestMengePruefung)
		{
			// Starts as true. Position checks, the target dialogs and the pallet prompt can set it
			// to false without returning at once. The transaction block further down runs only
			// while it is still true.
			bool blnReturn = true;
			// Collects the messages of all failing positions through the ref parameter of
			// pruefenBelegPos. It is shown only on the failure path near the end.
			string _meldung = string.Empty;
			int belposindex;
			// Decides between ZielbelegDrucken.Bearbeitung and Abschluss. It is also passed to
			// setBelegVerarbeitetBearbeitetInBearbeitung after a commit.
			bool zielbelegdrucken = false;

			// Lets the form handle pending window messages before the checks start.
			Application.DoEvents();

			// Both minimum checks run outside the try block and before any dialog, so a failure
			// here leaves the document untouched.
			if (!this.checkMinAnzahlpositionen())
			{
				return false;
			}
			if (!this.pruefungSollToleranzPositionenMin())
			{
				return false;
			}

			///try
			try
			{
                if (_session.aktuellerBeleg != null)
                {
                    // The memo dialog opens here only when MitDialogBelegMemo is exactly 2; any
                    // other value skips it at save time.
                    if (_session.aktuellerBeleg.Belegart.MitDialogBelegMemo == 2)
                    {
                        _session.aktuellerBeleg.OpenMemoDialog();
                    }
                }
				this.setZielBelegDrucken();
				this.setPositionPauseEnd();
                // Cancelling the transport unit dialog aborts the save. setZielBelegDrucken and
                // setPositionPauseEnd have already run and are not reverted here.
                DialogResult diadlgresult = this.setTransporteinheit();
				if (diadlgresult == DialogResult.Cancel)
				{
					return false;
				}

                // Only asks whether the transport units should be closed and sets a flag. This
                // step never aborts.
                transporteinheitenSchliessen();
                
				// Header mode fills every position. Position mode then fills only the current
				// position, and only if it has no target serial yet. Each returns false only when
				// its dialog ends with an empty value.
				if (!setBelegZielSeriennummer())
				{
					return false;
				}
				
				if (!setBelegPositionZielSeriennummer(_aktuelleBelegPosition))
				{
					return false;
				}

				//Fertigungsauftrag ID abfragen
				if (!setFertigungsauftragIDByBelegSave())
				{
					return false;
				}
				
				// Cancelling the user-field dialog aborts the save. The signature step below has
				// no abort path.
				diadlgresult = this.setUserfelder2Beleg();
				if (diadlgresult == DialogResult.Cancel)
				{
					return false;
				}
				this.setBelegUnterschrift();

				// A false result from the position location update aborts before the header-level
				// location update runs.
				if (!aktualisierenPositionLP())
				{
					return false;
				}
				//Check Artikel in Belegposition und zu Fertigungsauftrag
				if (_aktuelleBelegPosition != null)
				{
                    chekArtikel2FertigungAuftragPosition(_aktuelleBelegPosition);
				}

				if (_aktuelleBelegPosition != null)
				{
					chekPpsSollCharge(_aktuelleBelegPosition);
				}

				// Inverted convention: aktualisierenBelegLP returns true for "abort" (cancelled
				// dialog, failed pallet lookup, failed inventory, stock or event check) and false
				// for "continue".
				if (aktualisierenBelegLP())
				{
					return false;
				}

				if (_aktuelleBelegPosition != null)
				{
					// The end-of-capture time is stamped only after the target location is
					// settled. The checks below and saveLiveBelegPosition then see the position
					// with this time set.
					_aktuelleBelegPosition.MdeErfassungEnde = DateTime.Now;
				}

				//PRüfe Poisition sond es mehrer Verfallsdatum in einer Position gibt
				if (_aktuelleBelegPosition != null )
				{
                    checkAltersteVerfalsdatum(_aktuelleBelegPosition);
				}
                if (_aktuelleBelegPosition != null)
                {
                    chekMaximalAnzahlVerschiedenenArtikel(_aktuelleBelegPosition);
                }
                if (_aktuelleBelegPosition != null)
                {
                    saveLiveBelegPosition(_aktuelleBelegPosition);
                    
                }
			
			//END Try
			}
			catch (Exception ex)
			{
                // Any exception in the pre-save steps is shown as message 5301 with the method
                // name and stack trace. The same text goes to the error log, and the method
                // returns false before a transaction is opened.
                Messages.ZeigeMeldung(5301,new string[]{"speichere_Beleg", ex.Message + "\n" + ex.StackTrace});

				string strMsg = "Fehler Bei Belegspeichern \nFunction 'speichere_Beleg' \n" + ex.Message + "\n" + ex.StackTrace;
				Tools.SaveErrLog(strMsg);
				return false;
			}
			///End try
			lblPosStatustext.Text = Strings.String("*", 21).String;
			Application.DoEvents();

			///speichern
			Cursor.Current = Cursors.WaitCursor;
			if ((_session != null) && (_session.aktuellerBeleg != null))
			{
				// Every position is validated. A failing one sets blnReturn to false, but the loop
				// keeps going so _meldung gathers the messages for all positions.
				foreach (BelegPosition objBelegPosition in _session.aktuellerBeleg.BelPosList)
				{
					belposindex = objBelegPosition.Index;
					if (!this.pruefenBelegPos(ref _meldung, belposindex))
					{
						blnReturn = false;
					}
				}
			}


			///isSollbeleg
			if (_session.aktuellerBeleg != null)
			{
				if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
				{
					// True when mitSollRestMengePruefung is null or true.
					if (!(mitSollRestMengePruefung != null && mitSollRestMengePruefung == false))
					{
						Cursor.Current = Cursors.WaitCursor;
						// Asks whether the captured quantities fulfil the target document, with a
						// wait cursor shown during the query.
						bool blnSollbelegErledigt = _session.Sollbeleg.IstMenge2SollbelegErledigt(_session.aktuellerBeleg);
						Cursor.Current = Cursors.Default;
						///Soll ist Nocht nich erledigt
						if ((!blnSollbelegErledigt) && (blnReturn != false))
						{
							if (Messages.ZeigeMeldung(5039) == DialogResult.Yes)
							{
								blnReturn = true;
							}
							else
							{
								blnReturn = false;
							}
							if (blnReturn)
							{
								if (Messages.ZeigeMeldung(5055) == DialogResult.Yes)
								{
									zielbelegdrucken = true;
								}
							}
						}
						else if (blnSollbelegErledigt)
						{
							// Target fulfilled and the positions are valid: printing is chosen
							// without asking.
							if (blnReturn)
							{
								zielbelegdrucken = true;
							}
						}
					}
					// istBearbeitet overrides both answers above. For example, istBearbeitet =
					// false on a fulfilled target still gives Abschluss.
					if (istBearbeitet != null)
					{
						zielbelegdrucken = (bool) istBearbeitet;
					}
					if (zielbelegdrucken)
					{
						_session.aktuellerBeleg.ZielbelegDrucken = Enumerations.ZielbelegDrucken.Bearbeitung;
					}
					else
					{
						_session.aktuellerBeleg.ZielbelegDrucken = Enumerations.ZielbelegDrucken.Abschluss;
					}
				}
			}
			///End IF Soll beleg
			Cursor.Current = Cursors.Default;
			
			///Transation begin
			if (_session.aktuellerBeleg != null)
			{
                // The same condition selects the special branch in aktualisierenBelegLP. Here the
                // user must additionally scan the target pallet, and only while the save is still
                // valid.
                if ((blnReturn) && _session.aktuellerBeleg.Belegart.IstSonderBeleg && 
				    _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == Enumerations.OnlineKommissionierungModus.KeinModus &&
					_session.aktuellerBeleg.Belegart.PalInPalWirkung == Enumerations.PalInPalWirkung.AufZiel)
				{
					BelegLadungstraeger objBelegLadungstraeger = new BelegLadungstraeger(_dbManager, _mandant, _tools);
					string barCode;
					string barCodeTyp;
					DialogResult dlgResult = objBelegLadungstraeger.GetLadungstraegerDialog(out barCode, out barCodeTyp);
					// A cancelled dialog or an empty barcode returns the user to the position tab
					// and marks the save as failed, without a message.
					if (dlgResult != DialogResult.Cancel && barCode != "")
					{
						// Registers the scanned code as a pallet-type load carrier with zero IDs
						// on the document.
						objBelegLadungstraeger.InitBelegLadungstraeger(0, 0, barCode, barCodeTyp, 0, Enumerations.LadungstraegerTyp.Palette);
						_session.aktuellerBeleg.AddLadungstraeger(objBelegLadungstraeger);
					}
					else
					{
					showTab2BelegPos(null);
					blnReturn = false;
					}
				}
				//END Session
			}

			///LDanungsträger abholen
			if ((blnReturn))
			{
				if (_session.aktuellerBeleg != null)
				{
					// The load-carrier form opens on its delivery tab, but not for picking
					// documents. openLadungstraegerForm repeats these two checks.
					if (_session.aktuellerBeleg.Belegart.LadungstraegerAbfrageModus != Enumerations.Modus.Aus && (! _session.aktuellerBeleg.Belegart.IstKommissionierung))
					{
						this.openLadungstraegerForm(Enumerations.MDELadungstraegerVerursacher.ManuellLief);
					}
					// These two steps run before the transaction opens, so they are not undone by
					// a later rollback.
					deletePositionKommissionierungStart();
                    vorgeschlageneSollPositionEntschperren();
					Cursor.Current = Cursors.WaitCursor;
					// One local transaction covers the whole session save. Every path below either
					// rolls it back or commits it, and then disposes it.
					SqlCeTransaction transaction = _dbManager.LokaleVerbindung.BeginTransaction();
					try
					{
						// Disabling the position panel blocks input during the save. The finally
						// block re-enables it even when a catch block returns.
						disablePanelBelegPosition();
						Application.DoEvents();
						//Fehlmeldungsliste abchecken
						if (Beleg.BelegErrors == null)
						{
							Beleg.BelegErrors = new List<string>();
						}
						else
						{
							Beleg.BelegErrors.Clear();
						}

						// Takes a fresh number from GetTan("Log") so that all log lines of this
						// save share one ID. It is set back to 0 after a normal finish.
						int lLogID = _dbManager.GetTan("Log");
						Log.SetLogID(lLogID);
						Log.AddLine("\r\n--Beleg speichern " + DateTime.Now.ToLocalTime());
						//Eigentliches speichern
						this._session.Save(transaction);

						// Collected document errors are shown, but they do not set blnReturn to
						// false, so the transaction is still committed.
						if (Beleg.BelegErrors.Count > 0)
						{
							string fehlermeldung;
							fehlermeldung = Messages.MeldungString(5100);
							for (int i = 0; i <= Beleg.BelegErrors.Count - 1; i++)
							{
								fehlermeldung = fehlermeldung + "\n" + Beleg.BelegErrors[i];
							}
							MessageBox.Show(fehlermeldung, "belnetor MDE", MessageBoxButtons.OK,
								MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
						}
					}
					catch (ErrorCollection error1)
					{
						// ErrorCollection is caught before the general Exception. Its description
						// has separators converted by ChangeKHKSeparotorSymbol and is shown. The
						// handler then rolls back, disposes, writes the log and returns false.
						Cursor.Current = Cursors.Default;
						Tools.Metr.Close();
						string exMeldung;
						exMeldung = Strings.String("*", 22).String;
						exMeldung = exMeldung + " " + Strings.String("*", 23).String;

						exMeldung = exMeldung + "\r\n" + error1.Description();

						exMeldung = Tools.ChangeKHKSeparotorSymbol(exMeldung);

						MessageBox.Show(exMeldung, _tools.AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
							MessageBoxDefaultButton.Button1);
						transaction.Rollback();
						transaction.Dispose();
						Log.Save(exMeldung);
						GC.Collect();
						return false;
					}
					catch (Exception ex)
					{
						// Any other exception is handled the same way with ex.Message: close
						// Tools.Metr, show, roll back, dispose, log and return false.
						Cursor.Current = Cursors.Default;
						Tools.Metr.Close();
						string exMeldung;
						exMeldung = Strings.String("*", 22).String;
						exMeldung = exMeldung + " " + Strings.String("*", 23).String;
						exMeldung = exMeldung + "\r\n" + ex.Message;

						MessageBox.Show(exMeldung, _tools.AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
							MessageBoxDefaultButton.Button1);
						transaction.Rollback();
						transaction.Dispose();
						Log.Save(exMeldung);
						GC.Collect();

						return false;

					}
					finally
					{
						panelBelegPosition.Enabled = true;
					}
					//END try

					///Transaction commit oder ROLLNACK
					if ((blnReturn))
					{
						// Commits unless the transaction's TrackingContext equals
						// GetTransactionErrorNummer(); in that case it rolls back and reports
						// false. The log is deleted only on the commit path, so a rolled-back save
						// keeps its log lines.
						if (transaction.TrackingContext != _dbManager.GetTransactionErrorNummer())
						{
							Log.DeleteLog();
							transaction.Commit();
						}
						else
						{
							transaction.Rollback();
							blnReturn = false;
						}
					}
					else
					{
						transaction.Rollback();
					}
					transaction.Dispose();
					///END Transaction
					if (blnReturn && _session.aktuellerBeleg.Belegart.IstSollBeleg)
					{
						setBelegVerarbeitetBearbeitetInBearbeitung(zielbelegdrucken);
                        ActivityLog.SollBelegDone(_session.Sollbeleg);
					}
					Log.SetLogID(0);
					Cursor.Current = Cursors.Default;
				}
				//END LodnungsdATEN
			}
			else
			{
				// Long messages are cut at the first newline found from index 120 onward. For
				// example, 300 characters with that newline at index 135 keep the first 135
				// characters. Without such a newline the full text is shown.
				if (_meldung.Length > 120)
				{
					int cutPos = _meldung.IndexOf("\n", 120);
					if (cutPos >= 0)
					{
						_meldung = _meldung.Substring(0, cutPos);
					}

				}
				if (_meldung.Length > 0)
				{
					MessageBox.Show(_meldung, _tools.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning,
						MessageBoxDefaultButton.Button1);
				}

			}

			// Cleared once the save has finished normally.
			lblPosStatustext.Text = "";
			Application.DoEvents();
			return blnReturn;
		}
		///End function Save

		private void deletePositionKommissionierungStart()
		{
			// Acts only in the online picking modes Startet and StarteSimulation. It removes only
			// the last position, and only when its PosType is 1001.
			if (_session == null)
			{
				return;
			}
			if (_session.aktuellerBeleg == null)
			{
				return;
			}
			if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus != Enumerations.OnlineKommissionierungModus.Startet && 
				_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus != Enumerations.OnlineKommissionierungModus.StarteSimulation)
			{
				return;
			}
			if (_session.aktuellerBeleg.BelPosList.Count == 0)
			{
				return;
			}
			BelegPosition _belegPosition = _session.aktuellerBeleg.BelPosList[_session.aktuellerBeleg.BelPosList.Count - 1];

			if (_belegPosition.PosType == 1001 )
			{
				_session.aktuellerBeleg.DeleteBelegPosition(_belegPosition.Index);
			}
		}

		/// <summary>
		/// Marks the target document as processed, unlocks it under auto-sync, and optionally marks
		/// it as edited. Online mode uses the publisher calls that return an int, where -1 means
		/// failure. Offline calls return nothing, so intReturn stays 0. Any -1 or exception shows
		/// message 5200 and repeats the whole sequence from the start. The loop ends only after a
		/// pass completes cleanly.
		/// </summary>
		private void setBelegVerarbeitetBearbeitetInBearbeitung(bool setBelegBearbeitet)
		{
			if (!_session.aktuellerBeleg.Belegart.IstSollBeleg)
			{
				return;
			}
			if (_session.Sollbeleg == null)
			{
				return;
			}
			//'Sollbeleg verarbeitet und bearbeitet bei Bearbeitung offen


			bool neuErfassen = false;
			do
			{
				neuErfassen = false;
				int intReturn = 0;
				try
				{
					Application.DoEvents();
					Cursor.Current = Cursors.WaitCursor;
					if (_konfigurator.Settings.Online)
					{
						intReturn = _session.Sollbeleg.SetBelegVerarbeitetOnPublisher();
					}
					else
					{
						_session.Sollbeleg.SetBelegVerarbeitet();
					}
					if (intReturn == -1)
					{
						// continue in a do-while jumps to the condition. With neuErfassen set, the
						// next pass starts again with SetBelegVerarbeitet, and the lock is left in
						// place.
						Messages.ZeigeMeldung(5200,"");
						neuErfassen = true;
						//Sperre beleg nicht löschen
						continue;
					}
					//'Beleg entsperren
					/// Sperre bei Autosync
					if (autoSyncRepl())
					{
						// Unlocking happens only when autoSyncRepl() is true. Otherwise intReturn
						// keeps the value from the step above.
						intReturn = _session.Sollbeleg.BelegEntsperren();
					}

					if (intReturn == -1)
					{
						Messages.ZeigeMeldung(5200,"");
						Log.Save("frmMain.setBelegVerarbeitetBearbeitetInBearbeitung(bool setBelegBearbeitet)\n " +
								  Messages.MeldungString(5200));
						neuErfassen = true;
						continue;
					}

					// Only when setBelegBearbeitet is true is the document additionally marked as
					// edited, online or offline.
					if (setBelegBearbeitet)
					{
						if (_konfigurator.Settings.Online)
						{
							intReturn = _session.Sollbeleg.SetBelegBearbeitetOnPublisher();
						}
						else
						{
							_session.Sollbeleg.SetBelegBearbeitet();
						}
					}
					if (intReturn == -1)
					{
						Messages.ZeigeMeldung(5200,"");
						neuErfassen = true;
						continue;
					}

				}
				catch (Exception ex)
				{
					// The exception text is appended to message 5084 and shown under 5200; the
					// loop then retries.
					string meldung = Messages.MeldungString(5084);
					meldung = meldung + "\n" + ex.Message;
					Messages.ZeigeMeldung(5200, meldung);
					neuErfassen = true;
				}
				finally
				{
					Application.DoEvents();
					Cursor.Current = Cursors.Default;
				}
			} while (neuErfassen);
		}

        private void transporteinheitenSchliessen()
        {
            // Applies only to document types with MitTransporteinheit. "Yes" to message 5045,
            // which shows the current transport unit, sets the close flag; "No" leaves the flag as
            // it was.
            if (_session.aktuellerBeleg == null)
            {
                return;
            }
            if (!_session.aktuellerBeleg.Belegart.MitTransporteinheit)
            {
                return;
            }
            //'Transporteinheit eingabe bei Wareneingang und Warenausgang gemäß Funktion des Freilagerplatzes in den Belegart Setup
            string te = _session.aktuellerBeleg.Transporteinheit;

            if (Messages.ZeigeMeldung(5045,te)== DialogResult.Yes)
            {
                _session.aktuellerBeleg.TransporteinheitenSchliessen = true;
            }
        }

		/// <summary>
		/// Used in header mode (BelegKopfAnzeigen). It returns true without a prompt for other
		/// modes or when no document is open.
		/// </summary>
		private bool setBelegZielSeriennummer()
		{
			if (_session.aktuellerBeleg == null)
			{
				return true;
			}
			//'Modus Seriennummern Wareneinsatz nur für Bestelldispo Begleitschein
			//'Wareneinsatzmodus des Artikels wirkt
			if (_session.aktuellerBeleg.Belegart.SeriennummernWareneinsatzModus !=
			    Enumerations.SeriennummernWareneinsatzModus.BelegKopfAnzeigen)
			{
				return true;
			}
			frmInput frmZielSeriennummer = new frmInput();
			frmZielSeriennummer.Text = "Ziel-Seriennummer";
			frmZielSeriennummer.lblInfo.Text = "Ziel-Seriennummer";
			string ZielSerienummer = string.Empty;
			bool blnWarteDanebenButtonGedrückt = false;

			// The dialog is shown again while OK is pressed with an empty value. Any other result,
			// or a non-empty value, ends the loop.
			do
			{
				blnWarteDanebenButtonGedrückt = false;
				DialogResult dlgResult = frmZielSeriennummer.ShowDialog();
				ZielSerienummer = frmZielSeriennummer.ReturnValue;

				if ((dlgResult == DialogResult.OK) && (ZielSerienummer == string.Empty))
				{
					Messages.ZeigeMeldung(407);
					blnWarteDanebenButtonGedrückt = true;
				}
			} while (blnWarteDanebenButtonGedrückt);

			// An empty value after the loop returns false, which aborts speichere_Beleg.
			if (ZielSerienummer == string.Empty)
			{
				return false;
			}

			// The entered serial overwrites the target serial of every position and the serial of
			// each material-usage entry.
			for (int idx = 0; idx < _session.aktuellerBeleg.BelPosList.Count; idx++)
			{
				BelegPosition belPos = _session.aktuellerBeleg.BelPosList[idx];
				belPos.ZielSeriennummer = ZielSerienummer;
				for (int idx2 = 0; idx2 < belPos.SeriennummernWareneinsatzList.Count; idx2++)
				{
					SeriennummernWareneinsatz snWareneinsatz = belPos.SeriennummernWareneinsatzList[idx2];
					snWareneinsatz.Seriennummer = ZielSerienummer;
				}
			}
			return true;
		}

		/// <summary>
		/// Position-mode variant (BelegPosAnzeigen). A null position, another mode, or a position
		/// that already has a target serial needs no prompt.
		/// </summary>
		private bool setBelegPositionZielSeriennummer(BelegPosition belPos)
		{
			if (belPos == null)
			{
				return true;
			}
			//'Modus Seriennummern Wareneinsatz nur für Bestelldispo Begleitschein
			//'Wareneinsatzmodus des Artikels wirkt
			if (_session.aktuellerBeleg.Belegart.SeriennummernWareneinsatzModus !=
			    Enumerations.SeriennummernWareneinsatzModus.BelegPosAnzeigen)
			{
				return true;
			}
			if (belPos.ZielSeriennummer != string.Empty)
			{
				return true;
			}
			frmInput frmZielSeriennummer = new frmInput();
			frmZielSeriennummer.Text = "Ziel-Seriennummer";
			frmZielSeriennummer.lblInfo.Text = "Ziel-Seriennummer";
			string ZielSerienummer = string.Empty;
			bool blnWarteDanebenButtonGedrückt = false;

			do
			{
				blnWarteDanebenButtonGedrückt = false;
				DialogResult dlgResult = frmZielSeriennummer.ShowDialog();
				ZielSerienummer = frmZielSeriennummer.ReturnValue;

				if ((dlgResult == DialogResult.OK) && (ZielSerienummer == string.Empty))
				{
					Messages.ZeigeMeldung(407);
					blnWarteDanebenButtonGedrückt = true;
				}
			} while (blnWarteDanebenButtonGedrückt);

			if (ZielSerienummer == string.Empty)
			{
				return false;
			}
			// Only the given position and its own material-usage entries receive the value.
			belPos.ZielSeriennummer = ZielSerienummer;
			for (int idx = 0; idx < belPos.SeriennummernWareneinsatzList.Count; idx++)
			{
				SeriennummernWareneinsatz snWareneinsatz = belPos.SeriennummernWareneinsatzList[idx];
				snWareneinsatz.Seriennummer = ZielSerienummer;
			}

			return true;
		}
		///End funcion
		private bool setFertigungsauftragIDByBelegSave()
		{
			// The production order ID is only requested for PPS document types that are not target
			// documents and use KopfEingabe mode; every other case returns true.
			bool blnReturn = true;
			if (_session.aktuellerBeleg == null)
			{
				return blnReturn;
			}
			if (!_session.aktuellerBeleg.Belegart.IstPPS)
			{
				return blnReturn;
			}
			if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
			{
				return blnReturn;
			}
			if (_session.aktuellerBeleg.Belegart.FertigungsauftragIDAbfrageModus !=
				 Enumerations.FertigungsauftragIDAbfrageModus.KopfEingabe)
			{
				return blnReturn;
			}
			//SetFertigungsauftragID

			blnReturn = _session.aktuellerBeleg.SetFertigungsauftragID();

			// With no ID set, message 407 is shown, but the result of SetFertigungsauftragID is
			// returned unchanged. A true result from it therefore lets the save continue.
			if (_session.aktuellerBeleg.FaBelID == 0)
			{
				Messages.ZeigeMeldung(407);
				return blnReturn;
			}


			// With auto-sync and the check flag on, the order header is looked up. refStateFaBel
			// keeps the original ID because refFaBelGUID is passed by ref.
			if (_autoSync)
			{
				if (_session.aktuellerBeleg.Belegart.IstFertigungsauftragIDPruefen)
				{
					int refFaBelGUID = _session.aktuellerBeleg.FaBelID;
					string refBelNr = string.Empty;
					string refArtNr = string.Empty;
					int refAnzMitGut = 0;
					decimal refMength = 0;
					decimal refMengapos = 0;
					int refStateFaBel = refFaBelGUID;
					int refCharge = 0;
					// The lookup output values other than refFaBelGUID are not used here.
					blnReturn = this.getPPSFaBelegKopf(ref refFaBelGUID, ref refBelNr, ref refArtNr, ref refAnzMitGut, ref refMength, ref refMengapos, ref refCharge);
					if (!blnReturn)
					{
						Messages.ZeigeMeldung(5160);
						blnReturn = false;
					}
					else if ((blnReturn) && (refFaBelGUID == 0))
					{
						Messages.ZeigeMeldung(5227, refStateFaBel.ToString());
						blnReturn = false;
					}
				}
			}
			return blnReturn;
		}
		///End function

		private void openLadungstraegerForm(Enumerations.MDELadungstraegerVerursacher verursacher)
		{
			// Does nothing when no document is open, the load-carrier query mode is Aus, or the
			// document is a picking document.
			if (_session.aktuellerBeleg == null)
			{
				return;
			}
			if (_session.aktuellerBeleg.Belegart.LadungstraegerAbfrageModus == Enumerations.Modus.Aus)
			{
				return;
			}
			if (! _session.aktuellerBeleg.Belegart.IstKommissionierung)
			{
				Cursor.Current = Cursors.WaitCursor;
				frmLadungstraeger frmLt = new frmLadungstraeger(_session.aktuellerBeleg, _dbManager, _mandant, _tools);
				// ManuellRueck brings the return tab forward and ManuellLief the delivery tab;
				// other values keep the form's own tab order.
				if (verursacher == Enumerations.MDELadungstraegerVerursacher.ManuellRueck)
				{
					frmLt.tabRucknahme.BringToFront();
				}
				else if (verursacher == Enumerations.MDELadungstraegerVerursacher.ManuellLief)
				{
					frmLt.tabLieferung.BringToFront();
				}
				Cursor.Current = Cursors.Default;

				frmLt.ShowDialog();
			}
		}
		
		/// <summary>
		/// Settles the target storage location or target pallet for the document's positions. It
		/// returns true to abort the save and false to continue.
		/// </summary>
		private bool aktualisierenBelegLP()
		{
			// The target location ID starts from the document type's default, is replaced by the
			// target document's default if that is > 0, and may be overwritten by a dialog. The
			// stock check at the end uses it.
			int iTransporteinheitLP = 0;
			int iZielLagerplatzID = 0;
			// Passed to aktualisierenLPBelPos. Only the Entnahme branch sets it to false, and the
			// stock-neutral branch sets it back to true.
			bool blnForceMsg = true;

			bool blnReturn = false;
			//'Aktueller Lagerplatz als Übergabe der Ziel-Lagerplatz
			//'oder im Auswahlfenster der Daten aktualisieren auf (-1).

		    if (_session.aktuellerBeleg == null)
		    {
		        return blnReturn;
		    }
			//etwas AUF Beleg update
			if (_session.aktuellerBeleg.Belegart.DefaultZiellagerplatzID > 0)
			{
				iTransporteinheitLP = _session.aktuellerBeleg.Belegart.DefaultZiellagerplatzID;
			}
			//'Wenn Sollbeleg Vorschlagslagerplatz Aktualisieren
			if (_session.aktuellerBeleg.Belegart.IstSollBeleg && (_session.Sollbeleg != null) )
			{
				if ((_session.Sollbeleg.DefaultZiellagerplatzID > 0))
				{
					iTransporteinheitLP = _session.Sollbeleg.DefaultZiellagerplatzID;
				}
			}

			//'Wareneingang-Eingang
			long dbPaletteID;
			// Goods receipt and order dispatch act only for collective documents and always show
			// the dialog. The chosen location goes to iZielLagerplatzID, so iTransporteinheitLP
			// keeps the default for the final stock check.
			if (_session.aktuellerBeleg.Belegart.IstEKBeleg)
			{
				if (IsSammelBeleg())
				{
					//'Ziel-Palette/Laplatz ermitteln (Abfrage Es könnte auch leer gelasssen werden, dann fragt der Bediener den Ziel Ort später an
					dbPaletteID = 0;
					// The dialog pattern repeated throughout: Cancel aborts; a location ID > 0 is
					// assigned to the positions; otherwise a pallet ID is resolved; if neither is
					// set, the save aborts.
					DialogResult dglResult = this.GetZielLagerDialog(out iZielLagerplatzID, out dbPaletteID);
					if (dglResult == DialogResult.Cancel)
					{
						return blnReturn = true;                        
					}

					if (iZielLagerplatzID > 0)
					{
						// Mit Lagerplatz-ID als Ziel
						this.aktualisierenLPBelPos(iZielLagerplatzID, -1, -1, true);
					}
					else if (dbPaletteID != 0)
					{
						// Mit Ladungsträger-ID als Ziel
						int paletteLpID = 0;
						short paletteJahr = 0;
						// A failed pallet lookup aborts. Otherwise a pallet position is created
						// for that year, its target and current location are set to the pallet's
						// location, and the locations are copied into the source location.
						if (!this.getPaletteDaten(dbPaletteID, out paletteLpID, out paletteJahr))
						{
							return blnReturn = true;
						}
						BelegPosition objBelPos;
						objBelPos = _session.aktuellerBeleg.InitBelegPositionPalette(dbPaletteID, paletteJahr);
						objBelPos.ZielLPKennung = paletteLpID;
						objBelPos.LagerplatzID = paletteLpID;
						this.aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
					}
					else
					{
						return blnReturn = true;
					}
				}
			}//'EINGANG
			//'BESTELLDISPO
			else if (_session.aktuellerBeleg.Belegart.IstBestelldispo)
			{
				if (IsSammelBeleg())
				{
					//'Ziel-Palette/Laplatz ermitteln (Abfrage Es könnte auch leer gelasssen werden, dann fragt der Bediener den Ziel Ort später an
					dbPaletteID = 0;
					DialogResult dglResult = this.GetZielLagerDialog(out iZielLagerplatzID, out dbPaletteID);
					if (dglResult == DialogResult.Cancel)
					{
						return blnReturn = true;
					}
					if (iZielLagerplatzID > 0)
					{
						//'Mit Lagerplatz-ID als Ziel
						this.aktualisierenLPBelPos(iZielLagerplatzID, -1, -1, true); 
					}
					else if (dbPaletteID != 0)
					{
						//'Mit Ladungsträger-ID als Ziel
						int paletteLpID = 0;
						short paletteJahr = 0;
						if (!this.getPaletteDaten(dbPaletteID, out paletteLpID, out paletteJahr))
						{
							return blnReturn = true;
						}
						BelegPosition objBelPos;
						objBelPos = _session.aktuellerBeleg.InitBelegPositionPalette(dbPaletteID, paletteJahr);
						objBelPos.ZielLPKennung = paletteLpID;
						objBelPos.LagerplatzID = paletteLpID;
						this.aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
					}
					else
					{
						return blnReturn = true;
					}
				}
			}//'BESTELLDISPO

			//'Kommisionierung
			//'-------------
			else if (_session.aktuellerBeleg.Belegart.IstKommissionierung)
			{
				//'Ziel-Palette/Laplatz ermitteln (Abfrage Es könnte auch leer gelasssen werden, dann fragt der Bediener den Ziel Ort später an
				dbPaletteID = 0;
				// Picking shows the dialog only when no default location exists. The &&
				// short-circuit skips the dialog otherwise, and dbPaletteID then stays 0.
				if ((iTransporteinheitLP == 0) && (this.GetZielLagerDialog(out iTransporteinheitLP, out dbPaletteID) == DialogResult.Cancel))
				{
					return blnReturn = true;
				}

				if ((iTransporteinheitLP > 0))
				{
					this.aktualisierenLPBelPos(iTransporteinheitLP, -1, iTransporteinheitLP, blnForceMsg);
				}
				else if (dbPaletteID != 0)
				{
					int paletteLpID = 0;
					short paletteJahr = 0;
					if (!this.getPaletteDaten(dbPaletteID, out paletteLpID, out paletteJahr))
					{
						return blnReturn = true;
					}
					BelegPosition objBelPos;
					objBelPos = _session.aktuellerBeleg.InitBelegPositionPalette(dbPaletteID, paletteJahr);
					objBelPos.ZielLPKennung = paletteLpID;
					objBelPos.LagerplatzID = paletteLpID;
					this.aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
				}
				else
				{
					// No location and no pallet sets true without returning. The stock check and
					// events below are then skipped, and true still aborts the save.
					blnReturn = true;
				}
			}//'Kommissionierung
			//'PPS
			//'---
			else if (_session.aktuellerBeleg.Belegart.IstPPS)
			{
				// In PPS only collective "FM" feedback documents are handled; other PPS documents
				// continue without a location update.
				if ((_session.aktuellerBeleg.Belegart.IstPpsRueckmeldung &&
				     _session.aktuellerBeleg.Belegart.StandardBelegartKennzeichen == "FM")
				    && _session.aktuellerBeleg.Belegart.IstSammelbeleg)
				{
					if ((iTransporteinheitLP != 0))
					{
						// A known default location is assigned directly, without any dialog.
						this.aktualisierenLPBelPos(iTransporteinheitLP, -1, iTransporteinheitLP, true);
					}
					else
					{
						//'Ziel-Palette/Laplatz ermitteln (Abfrage Es könnte auch leer gelasssen werden, dann fragt der Bediener den Ziel Ort später an
						dbPaletteID = 0;
						if ((iTransporteinheitLP == 0) && (this.GetZielLagerDialog(out iTransporteinheitLP, out dbPaletteID) == DialogResult.Cancel))
						{
							return blnReturn = true;
						}
						if ((iTransporteinheitLP > 0))
						{
							this.aktualisierenLPBelPos(iTransporteinheitLP, -1, iTransporteinheitLP, true);
						}
						else if (dbPaletteID != 0)
						{
							int paletteLpID = 0;
							short paletteJahr = 0;
							if (!this.getPaletteDaten(dbPaletteID, out paletteLpID, out paletteJahr))
							{
								return blnReturn = true;
							}
							BelegPosition objBelPos;
							objBelPos = _session.aktuellerBeleg.InitBelegPositionPalette(dbPaletteID, paletteJahr);
							objBelPos.ZielLPKennung = paletteLpID;
							objBelPos.LagerplatzID = paletteLpID;
							this.aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
						}
						else
						{
							return blnReturn = true;
						}
					}
				}
			}//'PPS
		
			//'Lagerbewegung
			//'-------------
			else if (_session.aktuellerBeleg.Belegart.IstLagerbewegung)
			{
				//'Wenn Entnahme: ZielLP ist NULL/zu ermitteln!
				//'Wenn Einlagerung: TransporteinheitLP ist NULL!/zu ermittelnist HerkunftLP!!!
				if (IsLagerUmbuchung())
				{
					// For stock transfers, a collective Zugang first falls back to
					// geTransporteinheitLagerID and only then asks the user.
					if (IsSammelBeleg() && IsZugang())
					{
						//' Berechnen und Setzen TransporteinheitsLagerplatzID,HerkunftLP,ZielLP des Wareneinganges
						//' beim Zugang werden evtl. Ziellager_id und ZiellpID als TransporteinheitLP gesetzt!!!!
						//' sonst sucht der Anwender den Ziellagerplatz aus
						if ((iTransporteinheitLP == 0))
						{
							iTransporteinheitLP = geTransporteinheitLagerID();
						}
						//'Ziel-Palette/Laplatz ermitteln (Abfrage Es könnte auch leer gelasssen werden, dann fragt der Bediener den Ziel Ort später an
						dbPaletteID = 0;
						if ((iTransporteinheitLP == 0) && (this.GetZielLagerDialog(out iTransporteinheitLP, out dbPaletteID) == DialogResult.Cancel))
						{
							return blnReturn = true;
						}

						if ((iTransporteinheitLP > 0))
						{
							this.aktualisierenLPBelPos(iTransporteinheitLP, -1, iTransporteinheitLP, true);
						}
						else if (dbPaletteID != 0)
						{
							int paletteLpID = 0;
							short paletteJahr = 0;
							if (!this.getPaletteDaten(dbPaletteID, out paletteLpID, out paletteJahr))
							{
								return blnReturn = true;
							}
							BelegPosition objBelPos;
							objBelPos = _session.aktuellerBeleg.InitBelegPositionPalette(dbPaletteID, paletteJahr);
							objBelPos.ZielLPKennung = paletteLpID;
							objBelPos.LagerplatzID = paletteLpID;
							this.aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
						}
						else
						{
							return blnReturn = true;
						}
						//'wir benötigen noch die Ziel-Lagerplatz ID bei LS-Jobaufbau
						if (_session.aktuellerBeleg == null)
						{
							return blnReturn = true;
						}
					}
					else
					{
						if (IsSammelBeleg() && IsEntnahme())
						{
							// A collective withdrawal suppresses the forced message and asks only
							// when a current position exists.
							blnForceMsg = false;
							if (_aktuelleBelegPosition != null)
							{
								dbPaletteID = 0;
								if ((iTransporteinheitLP == 0) && (this.GetZielLagerDialog(out iTransporteinheitLP, out dbPaletteID) == DialogResult.Cancel))
								{
									return blnReturn = true;
								}
								if ((iTransporteinheitLP > 0))
								{
									this.aktualisierenLPBelPos(iTransporteinheitLP, -1, iTransporteinheitLP, blnForceMsg);
								}
								else if (dbPaletteID != 0)
								{
									int paletteLpID = 0;
									short paletteJahr = 0;
									if (!this.getPaletteDaten(dbPaletteID, out paletteLpID, out paletteJahr))
									{
										return blnReturn = true;
									}
									BelegPosition objBelPos;
									objBelPos = _session.aktuellerBeleg.InitBelegPositionPalette(dbPaletteID, paletteJahr);
									objBelPos.ZielLPKennung = paletteLpID;
									objBelPos.LagerplatzID = paletteLpID;
									// Unlike the other pallet paths, the withdrawal path also
									// copies the pallet year into BelegJahr.
									objBelPos.BelegJahr = paletteJahr;
									this.aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
								}
								else
								{
									return blnReturn = true;
								}
								//'wir benötigen noch die Ziel-Lagerplatz ID bei LS-Jobaufbau
								if (_session.aktuellerBeleg == null)
								{
									return blnReturn = true;
								}
							}
						}//'Entnahme
					}
					//'Bestandswirkung=0 (Lagerbestandsverschiebung)
					if ((_session.aktuellerBeleg.Belegart.Bestandswirkung == 0) && (_session.aktuellerBeleg.Belegart.IstSammelbeleg))
					{
						//' Berechnen und Setzen TransporteinheitsLagerplatzID,HerkunftLP,ZielLP des Wareneinganges
						//' beim Zugang werden evtl. Ziellager_id und ZiellpID als TransporteinheitLP gesetzt!!!!
						blnForceMsg = true;
						//'Ziel-Palette/Laplatz ermitteln (Abfrage Es könnte auch leer gelasssen werden, dann fragt der Bediener den Ziel Ort später an
						dbPaletteID = 0;
						if ((iTransporteinheitLP == 0) && (this.GetZielLagerDialog(out iTransporteinheitLP, out dbPaletteID) == DialogResult.Cancel))
						{
							return blnReturn = true;
						}
						if ((iTransporteinheitLP > 0))
						{
							this.aktualisierenLPBelPos(iTransporteinheitLP, -1, iTransporteinheitLP, blnForceMsg);
						}
						else if (dbPaletteID != 0)
						{
							int paletteLpID = 0;
							short paletteJahr = 0;
							if (!this.getPaletteDaten(dbPaletteID, out paletteLpID, out paletteJahr))
							{
								return blnReturn = true;
							}
							BelegPosition objBelPos;
							objBelPos = _session.aktuellerBeleg.InitBelegPositionPalette(dbPaletteID, paletteJahr);
							objBelPos.ZielLPKennung = paletteLpID;
							objBelPos.LagerplatzID = paletteLpID;
							this.aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
						}
						else
						{
							return blnReturn = true;
						}
						//'wir benötigen noch die Ziel-Lagerplatz ID bei LS-Jobaufbau
						if ((_session.aktuellerBeleg == null) )
						{
							return blnReturn = true;
						}
					}//'Bestandswirkung=0 (Lagerbestandsverschiebung)
				}
				//'LAGERUMBUCHUNG
				else if (!IsLagerUmbuchung() && IsSammelBeleg() && IsZugang())
				{
                        //' Berechnen und Setzen TransporteinheitsLagerplatzID,HerkunftLP,ZielLP des Wareneinganges
                        //' beim Zugang werden evtl. Ziellager_id und ZiellpID als TransporteinheitLP gesetzt!!!!
                        //'Ziel-Palette/Laplatz ermitteln (Abfrage Es könnte auch leer gelasssen werden, dann fragt der Bediener den Ziel Ort später an

                    //' sonst sucht der Anwender den Ziellagerplatz aus
                        if ((iTransporteinheitLP == 0))
                        {
                            iTransporteinheitLP = geTransporteinheitLagerID();
                        }
                        dbPaletteID = 0;
                        if ((iTransporteinheitLP == 0) && (this.GetZielLagerDialog(out iTransporteinheitLP, out dbPaletteID) == DialogResult.Cancel))
                        {
                            return blnReturn = true;
                        }

                        if ((iTransporteinheitLP > 0))
                        {
                            this.aktualisierenLPBelPos(iTransporteinheitLP, -1, iTransporteinheitLP, blnForceMsg);
                        }
                        else if (dbPaletteID != 0)
                        {
                            int paletteLpID = 0;
                            short paletteJahr = 0;
                            if (!this.getPaletteDaten(dbPaletteID, out paletteLpID, out paletteJahr))
                            {
                                return blnReturn = true;
                            }
                            BelegPosition objBelPos;
                            objBelPos = _session.aktuellerBeleg.InitBelegPositionPalette(dbPaletteID, paletteJahr);
                            objBelPos.ZielLPKennung = paletteLpID;
                            objBelPos.LagerplatzID = paletteLpID;
                            this.aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
                        }
                        else
                        {
                            return blnReturn = true;
                        }
                    
                }
				//'permanente Inventur prüfen
				if (_session.aktuellerBeleg.Belegart.IstSammelbeleg && iTransporteinheitLP != 0)
				{
					bool inventurOk = this.chekPermanenteInventur(iTransporteinheitLP);
					if (!inventurOk)
					{
						return blnReturn = true;
					}
				}
		    //'Lagerbewegung 
			}

		    //'sonder...
			//'with 1::Pal und Pos am Ziel plus Vorledureigänge schreiben
			//'OnlineKommissionierungModus 0
			else if (_session.aktuellerBeleg.Belegart.IstSonderBeleg 
				&& _session.aktuellerBeleg.Belegart.PalInPalWirkung == Enumerations.PalInPalWirkung.AufZiel && _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == Enumerations.OnlineKommissionierungModus.KeinModus)
			{
				//'SONDER
				//' Berechnen und Setzen TransporteinheitsLagerplatzID,HerkunftLP,ZielLP des Wareneinganges
				//' beim Zugang werden evtl. Ziellager_id und ZiellpID als TransporteinheitLP gesetzt!!!!
				//'Ziel-Palette/Laplatz ermitteln (Abfrage Es könnte auch leer gelasssen werden, dann fragt der Bediener den Ziel Ort später an

                //' sonst sucht der Anwender den Ziellagerplatz aus
                if ((iTransporteinheitLP == 0))
                {
                    iTransporteinheitLP = geTransporteinheitLagerID();
                }
				dbPaletteID = 0;
				if ((iTransporteinheitLP == 0) && (this.GetZielLagerDialog(out iTransporteinheitLP, out dbPaletteID) == DialogResult.Cancel))
				{
					return blnReturn = true;                    
				}

				if ((iTransporteinheitLP > 0))
				{
					this.aktualisierenLPBelPos(iTransporteinheitLP, -1, iTransporteinheitLP, blnForceMsg);
				}
				else if (dbPaletteID != 0)
				{
					int paletteLpID = 0;
					short paletteJahr = 0;
					if (!this.getPaletteDaten(dbPaletteID, out paletteLpID, out paletteJahr))
					{
						return blnReturn = true;
					}
					BelegPosition objBelPos;
					objBelPos = _session.aktuellerBeleg.InitBelegPositionPalette(dbPaletteID, paletteJahr);
					objBelPos.ZielLPKennung = paletteLpID;
					objBelPos.LagerplatzID = paletteLpID;
					this.aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
				}
				else
				{
					return blnReturn = true;
				}
				//'SONDER
			}
			
		    //'Bestand auf Ziellager prüfen
			if (!blnReturn)
		    {
			    if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager != Enumerations.Modus.Aus)
			    {
				    if (iTransporteinheitLP > 0)
				    {
						if (!this.chekBestandAufZielLagerFuerBeleg(iTransporteinheitLP))
						{
							blnReturn = true;
						}
				    }
			    }
		    }
		    // Events run for the current position, or for the last position if none is current.
		    // executeEvents returning false aborts the save.
		    BelegPosition currentBelegPosition = _aktuelleBelegPosition;   
            if (currentBelegPosition == null && _session.aktuellerBeleg.BelPosList.Count > 0)
            {
                int posIndex = _session.aktuellerBeleg.BelPosList.Count - 1;
                currentBelegPosition = _session.aktuellerBeleg.BelPosList[posIndex];                                                          
            }
            if (!blnReturn && !executeEvents(currentBelegPosition, "aktualisierenBelegLP",null))
            {
                blnReturn = true;
            }
			return blnReturn;
		}
		//'Beleg save
	}
}
