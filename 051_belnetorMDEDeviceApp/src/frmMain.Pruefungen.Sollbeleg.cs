/*
 * These are checks that run on a newly captured document position (BelegPosition) of
 * _session.aktuellerBeleg. Each check first returns early unless the flags of the current
 * Belegart, the online state or _autoSync make it apply. It then compares the position with a
 * Sollbeleg, production-order data, reservations, stock or serial-number validation. On a mismatch
 * it shows a numbered message through Messages.ZeigeMeldung. Depending on the mode value and the
 * user's answer, it may delete the position and set _aktuelleBelegPosition to null. Any later code
 * that reads _aktuelleBelegPosition after a check must therefore expect null.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using belnetor;
using belnetor.MDE.Shared;
using belnetor.Waage.Core;
using System.ServiceModel;

namespace belnetor.MDE.Device.App
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        #region Prüfmethoden one Malig

        /// <summary>
        /// Applies only to an initialized MischPalette position with sub positions, while online
        /// and with VeReservierungPruefen set. It reads every open reservation for the pallet's
        /// Versandeinheit and Belegjahr in one query. It then filters those rows in memory for each
        /// sub position. The first sub position with a matching reservation passes that
        /// reservation's BelID to checkVeReservierungMeldung, which decides the reaction.
        /// </summary>
        private void checkVeReservierungMischPalette(BelegPosition pos)
        {
            if (!_konfigurator.Settings.Online) return;
            if (pos == null) return;
            if (pos.Typ != Enumerations.PositionTyp.MischPalette) return;
            if (pos.Palette == null) return;
            if (!pos.Palette.IsInitialize) return;
            if (pos.BelPosSubPosListe.Count == 0) return;
            // Zero turns the check off; the values 1 to 3 pick the reaction in
            // checkVeReservierungMeldung.
            if (_session.Belegart.VeReservierungPruefen == 0) return;

            string strFilter = string.Empty;
            // A FaBelID of 0 means no order is linked, so no exclusion is added. Otherwise
            // reservations that belong to that same BelID do not count as a conflict.
            if (_session.aktuellerBeleg.FaBelID != 0)
            {
                strFilter = " AND BelID <> " + _session.aktuellerBeleg.FaBelID.ToString();
            }

            // The query keeps only non-deleted rows for this mandant, Versandeinheit and
            // Belegjahr. It does not filter by article, so one round trip serves all sub
            // positions.
            string query = "SELECT Artikelnummer, AuspraegungID, StID, BelID FROM abaReservierungen " +
                           "WHERE  Mandant = " + this._mandant.MandantID.ToString() +
                           " AND Versandeinheit = " + pos.Palette.Versandeinheit.ToString() +
                           " AND Belegjahr = " + pos.Palette.BelegJahr.ToString() +
                           strFilter +
                           " AND IstGeloescht = 0";

            // The current cursor is saved so it can be put back after the publisher call instead
            // of being forced to the default cursor.
            Cursor curCursor = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
            DataTable dtSerch = _dbManager.GetDataTableFromPublisher(query, "abaReservierungen");
            Cursor.Current = curCursor;

            // A null table or an empty result means there is no reservation to report, so the
            // position stays without any message.
            if (dtSerch == null) return;
            if (dtSerch.Rows.Count == 0) return;

            int faBelID0 = 0;
            bool reservationGefunden = false;
            for (int i = 0; i < pos.BelPosSubPosListe.Count; i++)
            {
                string reserviertArtikelnummer = pos.BelPosSubPosListe[i].Artikelnummer;
                int reserviertAuspraegungID = pos.BelPosSubPosListe[i].AuspraegungID;
                int reserviertStID = pos.BelPosSubPosListe[i].MdeBelPosStID;

                // The RowFilter matches article, AuspraegungID and StID. Single quotes in the
                // article number are doubled for the DataView expression syntax, so O'Neil becomes
                // 'O''Neil'. A null article number is filtered as an empty string.
                dtSerch.DefaultView.RowFilter = "Artikelnummer = '" + (reserviertArtikelnummer ?? string.Empty).Replace("'", "''") + "' AND AuspraegungID = " + reserviertAuspraegungID.ToString() + " AND StID = " + reserviertStID.ToString();
                if (dtSerch.DefaultView.Count > 0)
                {
                    reservationGefunden = true;
                    // A DBNull BelID becomes 0, and that 0 is the value shown in the message.
                    faBelID0 = dtSerch.DefaultView[0].Row.IsNull("BelID") ? 0 : (int)dtSerch.DefaultView[0].Row["BelID"];

                    // Only the first matching sub position is used, so at most one message
                    // appears, however many sub positions are reserved.
                    break;
                }
            }

            if (!reservationGefunden) return;
            this.checkVeReservierungMeldung(pos, faBelID0);
        }

        /// <summary>
        /// Mode 1 shows message 5256 and always removes the position. Mode 2 asks with 5257 and
        /// removes it only on No. Mode 3 shows 5258 and keeps the position. Any other value does
        /// nothing. The Versandeinheit and the BelID found by the caller fill the message
        /// placeholders.
        /// </summary>
        private void checkVeReservierungMeldung(BelegPosition pos, int faBelID)
        {

            bool ableschen = false;
            if (_session.Belegart.VeReservierungPruefen == 1)
            {
                Messages.ZeigeMeldung(5256, new[] { pos.Palette.Versandeinheit.ToString(), faBelID.ToString() });
                ableschen = true;
            }
            else if (_session.Belegart.VeReservierungPruefen == 2)
            {
                DialogResult f = Messages.ZeigeMeldung(5257, new[] { pos.Palette.Versandeinheit.ToString(), faBelID.ToString() });

                if (f == DialogResult.No)
                {
                    ableschen = true;
                }
            }
            else if (_session.Belegart.VeReservierungPruefen == 3)
            {
                Messages.ZeigeMeldung(5258, new[] { pos.Palette.Versandeinheit.ToString(), faBelID.ToString() });
            }

            if (ableschen)
            {
                // Deletion uses pos.Index; the field is cleared afterwards so later steps do not
                // act on the removed position.
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// Returns true whenever the check does not apply: no auto sync, not a PPS Belegart, the
        /// quantity check flag is off, no FaBelID, or no article. The ref values are seeded from
        /// the order and the position, and getPPSFaBelegKopf fills them. After that call, this
        /// method treats an empty artikelnummerFromFa as "article not in the order", menge as the
        /// target and alreadyRegistred as the amount already reported.
        /// </summary>
        private bool checkSollMenge2FaBelegArtikel(BelegPosition pos)
        {
            bool retResult = true;
            if (!_autoSync) return retResult;
            if (pos == null) return retResult;
            if (!_session.aktuellerBeleg.Belegart.IstPPS) return retResult;
            if (!_session.aktuellerBeleg.Belegart.IstFertigungsauftragPositionMengeSollPruefen) return retResult;
            if (_session.aktuellerBeleg.FaBelID == 0) return retResult;
            if (string.IsNullOrEmpty(pos.Artikelnummer)) return retResult;

            // Bei Erstellen von Positionsrückmeldung für einen Artikel prüfen, ob bei aktuellem NVH-Satz bereits die Sollmenge erreicht ist
            int faBelID = _session.aktuellerBeleg.FaBelID;
            string belegNummer = string.Empty;
            string artikelnummerFromFa = pos.Artikelnummer;
            int auspraegungIdFromFa = pos.AuspraegungID;
            decimal menge = 0;
            decimal alreadyRegistred = 0;
            int faBelPostID = 0;
            // If the lookup fails, message 5242 is shown and false is returned, but the position
            // is kept.
            retResult = getPPSFaBelegKopf(ref faBelID, ref belegNummer, ref artikelnummerFromFa, ref auspraegungIdFromFa, ref menge, ref alreadyRegistred, ref faBelPostID);
            if (!retResult)
            {
                Messages.ZeigeMeldung(5242);
                return retResult;
            }

            // An article missing from the order is only asked about when wrong articles are
            // allowed. On No the position is deleted and false is returned; on Yes the quantity
            // comparison below still runs.
            if (artikelnummerFromFa == string.Empty && _session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig == true)
            {
                if (Messages.ZeigeMeldung(5053, pos.Artikelnummer) == DialogResult.No)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                    _aktuelleBelegPosition = null;
                    return false;
                }
            }
            else if (artikelnummerFromFa == string.Empty && _session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig == false)
            {
                // When wrong articles are not allowed, the missing article is rejected outright:
                // the message is shown, the position is deleted and false is returned.
                Messages.ZeigeMeldung(5038, pos.Artikelnummer);
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
                return false;
            }

            // Umrechnung ME
            decimal umrechnungsFaktorLME = 0;
            // A factor of 0 is treated as 1, so an unset factor leaves the quantities unchanged
            // instead of zeroing them. With factor 12, a target of 10 becomes 120 and an already
            // registered 4 becomes 48.
            if (pos.Artikel.UmrechnungsFaktorLME == 0)
            {
                umrechnungsFaktorLME = 1;
            }
            else
            {
                umrechnungsFaktorLME = pos.Artikel.UmrechnungsFaktorLME;
            }
            menge = menge * umrechnungsFaktorLME;
            alreadyRegistred = alreadyRegistred * umrechnungsFaktorLME;

            // Umrechnung Mengenart CMU
            menge = pos.GetMenge(menge, (Enumerations.MDEMengeArten)pos.MengeArt);
            // The target and the registered amount both go through GetMenge with the position's
            // MengeArt, so the comparison below is made in the same kind of quantity as pos.Menge.
            alreadyRegistred = pos.GetMenge(alreadyRegistred, (Enumerations.MDEMengeArten)pos.MengeArt);

            // Prüfung aktuelle Menge
            if (((pos.Menge + alreadyRegistred) > menge) == true)
            {
                // The message appears only when the total would exceed the target; reaching it
                // exactly is allowed. With target 120 and 48 registered, entering 80 gives 128 >
                // 120 and prompts, while 72 gives exactly 120 and passes. The message shows the
                // entered pos.Menge, not the total.
                DialogResult antw = Messages.ZeigeMeldung(5049, new[] { pos.Artikelnummer, pos.Menge.ToString("G0"), menge.ToString("G0") });
                if (antw == DialogResult.Yes)
                {
                    retResult = true;
                }
                else
                {
                    // Any answer other than Yes removes the current position and makes the method
                    // return false.
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                    retResult = false;
                }
            }
            return retResult;
        }

        /// <summary>
        /// Works like checkSollMenge2FaBelegArtikel, but it is gated by the resource quantity flag
        /// and reads through getPPSFaBelegPosition. It does not require the position to carry an
        /// article number before the lookup. It returns true when the check does not apply or the
        /// user accepts the excess.
        /// </summary>
        private bool checkSollMenge2FaBelegPositionArtikel(BelegPosition pos)
        {
            bool retResult = true;
            if (!_autoSync) return retResult;
            if (pos == null) return retResult;
            if (!_session.aktuellerBeleg.Belegart.IstPPS) return retResult;
            if (!_session.aktuellerBeleg.Belegart.IstFertigungsauftragPositionenRessourceMengePruefen) return retResult;
            if (_session.aktuellerBeleg.FaBelID == 0) return retResult;

            int faBelID = _session.aktuellerBeleg.FaBelID;
            string artikelnummerFromFa = pos.Artikelnummer;
            int auspraegungIdFromFa = pos.AuspraegungID;
            decimal menge = 0;
            decimal alreadyRegistered = 0;
            retResult = getPPSFaBelegPosition(ref faBelID, ref artikelnummerFromFa, ref auspraegungIdFromFa, ref menge, ref alreadyRegistered);
            if (!retResult)
            {
                // A failed lookup shows message 5242 and returns false without deleting the
                // position.
                Messages.ZeigeMeldung(5242);
                return retResult;
            }

            // The wrong-article rules match the other quantity check: ask when allowed and delete
            // on No, otherwise reject and delete.
            if (artikelnummerFromFa == string.Empty && _session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig == true)
            {
                if (Messages.ZeigeMeldung(5053, pos.Artikelnummer) == DialogResult.No)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                    _aktuelleBelegPosition = null;
                    return false;
                }
            }
            else if (artikelnummerFromFa == string.Empty && _session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig == false)
            {
                Messages.ZeigeMeldung(5038, pos.Artikelnummer);
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
                return false;
            }

            // Umrechnung ME
            decimal umrechnungsFaktorLME = 0;
            // As in the other quantity check, a factor of 0 is treated as 1 before both quantities
            // are scaled.
            if (pos.Artikel.UmrechnungsFaktorLME == 0)
            {
                umrechnungsFaktorLME = 1;
            }
            else
            {
                umrechnungsFaktorLME = pos.Artikel.UmrechnungsFaktorLME;
            }
            menge = menge * umrechnungsFaktorLME;
            alreadyRegistered = alreadyRegistered * umrechnungsFaktorLME;

            // Umrechnung Mengenart CMU
            menge = pos.GetMenge(menge, (Enumerations.MDEMengeArten)pos.MengeArt);
            // The target and the registered amount are converted with the position's MengeArt so
            // the comparison below is made against pos.Menge.
            alreadyRegistered = pos.GetMenge(alreadyRegistered, (Enumerations.MDEMengeArten)pos.MengeArt);

            // Prüfung aktuelle Menge
            if (((pos.Menge + alreadyRegistered) > menge) == true)
            {
                // Unlike the other quantity check, the message shows the resulting total. With 48
                // registered and 80 entered it shows 128 against the target.
                decimal calculatedMenge = pos.Menge + alreadyRegistered;
                DialogResult antw = Messages.ZeigeMeldung(5049, new[] { pos.Artikelnummer, calculatedMenge.ToString("G0"), menge.ToString("G0") });
                if (antw == DialogResult.Yes)
                {
                    retResult = true;
                }
                else
                {
                    // Any answer other than Yes removes the current position and returns false.
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                    retResult = false;
                }
            }
            return retResult;
        }

        /// <summary>
        /// Runs only in OnlineProduktionModus 2 on a non-Soll Belegart and only when the current
        /// position has an article. It reads the article and AuspraegungID from
        /// _aktuelleBelegPosition, not from the parameter. chekArtikel2DirektProduktion later
        /// checks against this list.
        /// </summary>
        private void initArtikelResourceList2DirektProduktion(BelegPosition pos)
        {
            if (_session == null) return;
            if (_session.aktuellerBeleg == null) return;
            if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus != 2) return;
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg) return;
            if (_aktuelleBelegPosition == null) return;
            if (_aktuelleBelegPosition.Artikelnummer == null) return;
            if (_aktuelleBelegPosition.Artikelnummer == "") return;
            // The list is loaded only while abaMdeGetRessourcenliste is still null, so later
            // positions reuse the first load. If Direktproduktion is null, nothing is loaded.
            if (_session.Direktproduktion != null && (_session.Direktproduktion.abaMdeGetRessourcenliste == null))
            {
                // Artikelress. ins struct einlesen.
                _session.Direktproduktion.InitresourceList(_aktuelleBelegPosition.Artikelnummer, _aktuelleBelegPosition.AuspraegungID);
            }
        }

        /// <summary>
        /// Accepts the current position when its article and AuspraegungID appear in the
        /// Direktproduktion resource list. Otherwise the handling depends on
        /// IstFalscheArtikelZulaessig. When it is allowed, the user is asked, with the NVE included
        /// in pallet mode, and the position is deleted on No. When it is not allowed, a message is
        /// shown and the position is always deleted. The check is skipped when there is no
        /// ResourcePosition.
        /// </summary>
        private void chekArtikel2DirektProduktion()
        {
            if (_aktuelleBelegPosition == null) return;
            if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus != 2) return;
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg) return;
            if (_session.Direktproduktion == null) return;
            if (_session.aktuellerBeleg.ResourcePosition == null) return;
            bool ableschen = false;

            // A found article ends the check with no message.
            if (_session.Direktproduktion.IstArtikelInRessourceExist(_aktuelleBelegPosition.Artikelnummer, _aktuelleBelegPosition.AuspraegungID))
                return;

            if (_session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig == true)
            {
                if (this.IsPalettenMode())
                {
                    if (Messages.ZeigeMeldung(5054, new[] { _aktuelleBelegPosition.NVE.ToString(), _aktuelleBelegPosition.Artikelnummer }) == DialogResult.No)
                    {
                        ableschen = true;
                    }
                }
                else
                {
                    if (Messages.ZeigeMeldung(5053, _aktuelleBelegPosition.Artikelnummer) == DialogResult.No)
                    {
                        ableschen = true;
                    }
                }

                if (ableschen)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                    return;
                }
            }
            else
            {
                // Wrong articles are not allowed here, so after the message the position is
                // removed whatever the user does.
                if (this.IsPalettenMode())
                {
                    Messages.ZeigeMeldung(5134, new[] { _aktuelleBelegPosition.NVE.ToString(), _aktuelleBelegPosition.Artikelnummer });
                }
                else
                {
                    Messages.ZeigeMeldung(5038, _aktuelleBelegPosition.Artikelnummer);
                }

                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// Compares the current position against the article list of the Sollbeleg. The text in
        /// eingabe is used only in the pallet-mode messages. Missing articles are gathered into one
        /// text so that a single message covers all of them.
        /// </summary>
        private void chekArtikel2Sollbeleg(string eingabe)
        {
            bool ableschen = false;
            string notExistArt = string.Empty;
            BelegPosition pos;
            bool alleInSollBelegVorhanden = true;

            if (_aktuelleBelegPosition == null) return;
            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg) return;
            if (_aktuelleBelegPosition.Artikelnummer == null) return;
            if (_aktuelleBelegPosition.Artikelnummer == "") return;
            if (_session.Sollbeleg.dtBelegePositionen.Rows.Count == 0) return;

            // When SaveZulassig is set, only the position's own article is checked. Otherwise each
            // sub position in BelPosSubPosListe is checked.
            if (_aktuelleBelegPosition.SaveZulassig)
            {
                if (!_session.Sollbeleg.IstArtikelInBelegExist(_aktuelleBelegPosition.Artikelnummer, _aktuelleBelegPosition.AuspraegungID))
                {
                    alleInSollBelegVorhanden = false;
                    // An AuspraegungID of 0 is written as the bare article number; any other value
                    // is appended after a colon.
                    if (_aktuelleBelegPosition.AuspraegungID == 0)
                    {
                        notExistArt = _aktuelleBelegPosition.Artikelnummer;
                    }
                    else
                    {
                        notExistArt = _aktuelleBelegPosition.Artikelnummer + ":" + _aktuelleBelegPosition.AuspraegungID.ToString();
                    }
                }
            }
            else
            {
                for (int i = 0; i < _aktuelleBelegPosition.BelPosSubPosListe.Count; i++)
                {
                    pos = _aktuelleBelegPosition.BelPosSubPosListe[i];

                    // Each missing sub position adds to the list. Missing A with ID 0 and B with
                    // ID 3 produce "A, B:3".
                    if (!_session.Sollbeleg.IstArtikelInBelegExist(pos.Artikelnummer, pos.AuspraegungID) && _session.Sollbeleg.dtBelegePositionen.Rows.Count > 0)
                    {
                        alleInSollBelegVorhanden = false;
                        if (notExistArt.Equals(""))
                        {
                            if (pos.AuspraegungID == 0)
                            {
                                notExistArt = pos.Artikelnummer;
                            }
                            else
                            {
                                notExistArt = pos.Artikelnummer + ":" + pos.AuspraegungID.ToString();
                            }
                        }
                        else
                        {
                            if (pos.AuspraegungID == 0)
                            {
                                notExistArt = notExistArt + ", " + pos.Artikelnummer;
                            }
                            else
                            {
                                notExistArt = notExistArt + ", " + pos.Artikelnummer + ":" + pos.AuspraegungID.ToString();
                            }
                        }
                    }
                }
            }

            if (!alleInSollBelegVorhanden)
            {
                // When wrong articles are allowed, a No answer deletes the position. In pallet
                // mode the message uses 5054 with eingabe; otherwise it uses 5053.
                if (_session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig == true)
                {
                    if (this.IsPalettenMode())
                    {
                        if (Messages.ZeigeMeldung(5054, new[] { eingabe, notExistArt }) == DialogResult.No)
                        {
                            ableschen = true;
                        }
                    }
                    else
                    {
                        if (Messages.ZeigeMeldung(5053, notExistArt) == DialogResult.No)
                        {
                            ableschen = true;
                        }
                    }

                    if (ableschen)
                    {
                        _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                        _aktuelleBelegPosition = null;
                        return;
                    }
                }
                else
                {
                    // When wrong articles are not allowed, the position is always deleted after
                    // the message. Outside pallet mode the message names the main article number.
                    if (this.IsPalettenMode())
                    {
                        Messages.ZeigeMeldung(5134, new[] { eingabe, notExistArt });
                    }
                    else
                    {
                        Messages.ZeigeMeldung(5038, _aktuelleBelegPosition.Artikelnummer);
                    }

                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                }
            }
        }

        /// <summary>
        /// Applies only online, on a Soll Belegart with SollbelegSperrModus 2, and when the
        /// position references a Soll position. It reads the lock state of that referenced row from
        /// abaMdeBelegePositionen. The position is kept only when this machine owns the row, or
        /// when the row is unowned, unlocked and still present in the local Sollbeleg.
        /// </summary>
        private void checkGesperrteSollPosition(BelegPosition pos)
        {
            if (!_dbManager.Konfiguration.Settings.Online) return;
            if (_session == null) return;
            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg) return;
            if (_session.aktuellerBeleg.Belegart.SollbelegSperrModus != 2) return;
            if (pos == null) return;
            if (pos.Artikel == null) return;
            if (pos.ReferenzBelegPositionSoll == null) return;

            BelegPosition collisionPos;

            string query = "select InBearbeitung, SperrStatus from abaMdeBelegePositionen " +
                            "where Mandant  = " + this._mandant.MandantID.ToString() +
                            " and MachineID  = " + Tools.Str2Sql(_session.Sollbeleg.MachineID) +
                            " and SessionID = " + _session.Sollbeleg.SessionID.ToString() +
                            " and MdeBelID = " + _session.Sollbeleg.MdeBelID.ToString() +
                            " and MdeBelPosID = " + pos.ReferenzBelegPositionSoll.MdeBelPosID.ToString();

            // A null table or no row means nothing is known about a lock, and the position is
            // kept.
            DataTable dtSollBelPos = _dbManager.GetDataTableFromPublisher(query, "abaMdeBelegePositionen");

            if (dtSollBelPos == null) return;
            if (dtSollBelPos.Rows.Count == 0) return;

            // DBNull becomes an empty string or 0. The direct unboxing casts require the columns
            // to come back as string and Int16.
            string inBearbeitung = dtSollBelPos.Rows[0].IsNull("InBearbeitung") ? string.Empty : (string)dtSollBelPos.Rows[0]["InBearbeitung"];
            short sperrStatus = dtSollBelPos.Rows[0].IsNull("SperrStatus") ? (short)0 : (short)dtSollBelPos.Rows[0]["SperrStatus"];
            bool deleteCurrentPos = false;

            // The row is locked but not owned by anyone, so message 5325 is shown and the position
            // is removed.
            if (string.IsNullOrEmpty(inBearbeitung) && sperrStatus != 0)
            {
                Messages.ZeigeMeldung(5325, pos.Artikelnummer);
                deleteCurrentPos = true;
            }
            else if (!string.IsNullOrEmpty(inBearbeitung) && inBearbeitung != _dbManager.Konfiguration.MachineID)
            {
                Messages.ZeigeMeldung(5324, pos.Artikelnummer);
                deleteCurrentPos = true;
            }
            else if (string.IsNullOrEmpty(inBearbeitung) && sperrStatus == 0)
            {
                // The row is free, so it must still exist in the local Sollbeleg under the same
                // MachineID, SessionID, MdeBelID, MdeBelPosID and MdeBelPosStID. If it is not
                // found, the position is rejected with message 5325.
                collisionPos = _session.Sollbeleg.GetBelegPosition(_session.Sollbeleg.MachineID, _session.Sollbeleg.SessionID,
                      _session.Sollbeleg.MdeBelID, pos.ReferenzBelegPositionSoll.MdeBelPosID, pos.ReferenzBelegPositionSoll.MdeBelPosStID);

                if (collisionPos == null)
                {
                    Messages.ZeigeMeldung(5325, pos.Artikelnummer);
                    deleteCurrentPos = true;
                }
            }

            if (deleteCurrentPos)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// Checks each charge on each reference of the current position against the charges of the
        /// referenced Soll position and collects the unknown ones into a comma list. The reaction
        /// depends on the mode. komplette_Eingabe asks and deletes on any answer other than Yes.
        /// verteilte_Eingabe informs and always deletes. Mode 3 only informs. The check is skipped
        /// once IstSollChargenInChargeFormGeprueft is set.
        /// </summary>
        private void chekCharge2SollbelegPosition(BelegPosition pos)
        {

            if (_aktuelleBelegPosition == null) return;
            if (_session.aktuellerBeleg.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.keine_Eingabe_vorhanden) return;
            if (!(_session.aktuellerBeleg.Belegart.MitNachweispflicht)) return;
            if (pos == null) return;
            if (pos.Artikel == null) return;
            if (pos.Artikel.Chargenpflicht == 0) return;
            if (pos.ReferenzBelegPositionSoll == null) return;
            if (pos.ReferenzBelegPositionSoll.ChargenListe == null) return;
            if (pos.ReferenzBelegPositionSoll.ChargenListe.Count == 0) return;
            if (pos.IstSollChargenInChargeFormGeprueft) return;

            List<Structurs.PositionCharge> sollChargenListe = pos.ReferenzBelegPositionSoll.ChargenListe;
            BelegPositionReferenz currentPosRef;
            BelegPositionReferenzCh currentPosChargen;
            string notInSollChargenList = string.Empty;
            bool istVorhanden;

            for (int i = 0; i < _aktuelleBelegPosition.BelPosReferenzListe.Count; i++)
            {
                currentPosRef = _aktuelleBelegPosition.BelPosReferenzListe[i];

                for (int j = 0; j < currentPosRef.BelPosReferenzChListe.Count; j++)
                {
                    istVorhanden = false;
                    currentPosChargen = currentPosRef.BelPosReferenzChListe[j];

                    for (int k = 0; k < sollChargenListe.Count; k++)
                    {
                        // The comparison ignores case, so a Soll charge "ab12" accepts an entered
                        // "AB12". The loop continues after a hit, but that does not change the
                        // result.
                        if (sollChargenListe[k].Charge.ToLower() == currentPosChargen.Charge.ToLower())
                        {
                            istVorhanden = true;
                        }
                    }
                    if (!istVorhanden)
                    {
                        if (notInSollChargenList == string.Empty)
                        {
                            notInSollChargenList = currentPosChargen.Charge;
                        }
                        else
                        {
                            // Unknown charges are joined without spaces, for example "C7,C9". A
                            // charge that appears on two references is listed twice.
                            notInSollChargenList = notInSollChargenList + "," + currentPosChargen.Charge;
                        }
                    }
                }
            }

            // When every charge was found, no message is shown in any mode.
            if (notInSollChargenList == string.Empty) return;

            if (_session.aktuellerBeleg.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.komplette_Eingabe)
            {
                DialogResult antw = Messages.ZeigeMeldung(5310, "'" + notInSollChargenList + "'");

                if (antw != DialogResult.Yes)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                    return;
                }
            }
            else if (_session.aktuellerBeleg.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.verteilte_Eingabe)
            {
                Messages.ZeigeMeldung(5166, "'" + notInSollChargenList + "'");
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
                return;
            }
            else if (_session.aktuellerBeleg.Belegart.SollChargenModus == 3)
            {
                Messages.ZeigeMeldung(5166, "'" + notInSollChargenList + "'");
            }
        }

        /// <summary>
        /// Compares entered charge quantities with the charges of _aktuelleBelegPositionSoll, not
        /// with pos.ReferenzBelegPositionSoll. It returns false as soon as any charge exceeds its
        /// Soll quantity. It still returns false if the user accepts in komplette_Eingabe mode.
        /// </summary>
        private bool chekChargeMenge2Sollbeleg(BelegPosition pos, bool positionLoeschenZullassig)
        {
            bool retResult = true;
            if (_aktuelleBelegPosition == null) return retResult;
            if (_session.aktuellerBeleg.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.keine_Eingabe_vorhanden) return retResult;
            if (!(_session.aktuellerBeleg.Belegart.MitNachweispflicht)) return retResult;
            if (pos == null) return retResult;
            if (pos.Artikel == null) return retResult;
            if (pos.Artikel.Chargenpflicht == 0) return retResult;
            if (_aktuelleBelegPositionSoll == null) return retResult;
            if (_aktuelleBelegPositionSoll.ChargenListe == null) return retResult;
            if (_aktuelleBelegPositionSoll.ChargenListe.Count == 0) return retResult;

            List<Structurs.PositionCharge> sollChargenListe = _aktuelleBelegPositionSoll.ChargenListe;
            BelegPositionReferenz currentPosRef;
            BelegPositionReferenzCh currentPosChargen;
            string toMuchMenge = string.Empty;

            for (int i = 0; i < _aktuelleBelegPosition.BelPosReferenzListe.Count; i++)
            {
                currentPosRef = _aktuelleBelegPosition.BelPosReferenzListe[i];

                for (int j = 0; j < currentPosRef.BelPosReferenzChListe.Count; j++)
                {
                    bool sollItemGefunden = false;
                    currentPosChargen = currentPosRef.BelPosReferenzChListe[j];

                    for (int k = 0; k < sollChargenListe.Count; k++)
                    {
                        // Charge names must match exactly, including case, and only a strictly
                        // larger quantity counts. Each entry is compared on its own, so two
                        // entries of C1 with 6 each against a Soll of 10 are not flagged.
                        if (currentPosChargen.Charge == sollChargenListe[k].Charge && currentPosChargen.Menge > sollChargenListe[k].Menge)
                        {
                            sollItemGefunden = true;
                        }
                    }

                    if (sollItemGefunden)
                    {
                        if (toMuchMenge == string.Empty)
                        {
                            toMuchMenge = currentPosChargen.Charge;
                        }
                        else
                        {
                            toMuchMenge = toMuchMenge + "," + currentPosChargen.Charge;
                        }
                        // The result stays false even if the position is later kept.
                        retResult = false;
                    }
                }
            }

            if (toMuchMenge == string.Empty) return retResult;

            // In komplette_Eingabe the user can keep the excess with Yes. verteilte_Eingabe always
            // removes the position. Any other mode shows no message but still returns false.
            if (_session.aktuellerBeleg.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.komplette_Eingabe)
            {
                DialogResult antw = Messages.ZeigeMeldung(5259, toMuchMenge);

                if (antw != DialogResult.Yes)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                }
            }
            else if (_session.aktuellerBeleg.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.verteilte_Eingabe)
            {
                Messages.ZeigeMeldung(5260, toMuchMenge);
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                _aktuelleBelegPosition = null;
            }

            return retResult;
        }

        /// <summary>
        /// Checks the current position's NVE against the Versandeinheiten of its referenced Soll
        /// position. Mode 1 rejects a mismatch and deletes the position. Mode 2 asks and deletes on
        /// No. Any other mode does nothing. The guards read pos, but the validation and the
        /// messages use _aktuelleBelegPosition.NVE.
        /// </summary>
        private void chekVersandeinheit2Sollbeleg(BelegPosition pos)
        {

            bool ableschen = false;
            bool respDialog = true;

            if (_session.aktuellerBeleg.Belegart.SollVersandeinheitenModus == (int)Sollbeleg.EnumSollVersandeinheitenModus.keine_Eingabe_vorhanden) return;
            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg) return;
            if (pos == null) return;
            if (pos.ReferenzBelegPositionSoll == null) return;
            if (pos.Artikelnummer == null) return;
            if (pos.Artikelnummer == "") return;
            if (_session.Sollbeleg.dtBelegePositionen.Rows.Count == 0) return;
            // An NVE of 0 means no shipping unit was scanned, so there is nothing to validate.
            if (pos.NVE == 0) return;

            respDialog = pos.ReferenzBelegPositionSoll.ValidateVersandeinheitForSollVersandeinheit(_aktuelleBelegPosition.NVE);

            if (!respDialog)
            {
                if (_session.aktuellerBeleg.Belegart.SollVersandeinheitenModus == 1)
                {
                    Messages.ZeigeMeldung(5134, _aktuelleBelegPosition.NVE.ToString());
                    ableschen = true;
                }
                else if (_session.aktuellerBeleg.Belegart.SollVersandeinheitenModus == 2)
                {
                    if (Messages.ZeigeMeldung(5053, _aktuelleBelegPosition.NVE.ToString()) == DialogResult.No)
                    {
                        ableschen = true;
                    }
                }
            }

            if (ableschen)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// Applies only in pallet mode with an initialized article. It takes the charges reported
        /// by GetNotAllowedChargen on the first reference. If there are any, it lists them in
        /// message 5289, deletes the current position and returns false. It returns true when
        /// nothing is found.
        /// </summary>
        private bool checkNotAllowedChargen(BelegPosition pos, bool positionLoeschenZullassig)
        {
            bool retResult = true;

            if (pos == null) return retResult;
            if (!this.IsPalettenMode()) return retResult;
            if (pos.Artikel == null) return retResult;
            if (!pos.Artikel.IsInitialize) return retResult;

            List<string> notAllowedChargen = new List<string>();

            // Only the first reference is read, without a count check, so BelPosReferenzListe must
            // hold at least one entry when this point is reached.
            notAllowedChargen = pos.BelPosReferenzListe[0].GetNotAllowedChargen();

            if (notAllowedChargen.Count == 0) return retResult;
            retResult = false;

            string notAllowedChListe = string.Empty;
            for (int i = 0; i < notAllowedChargen.Count; i++)
            {
                if (notAllowedChListe == string.Empty)
                {
                    notAllowedChListe = notAllowedChargen[i];
                }
                else
                {
                    notAllowedChListe = notAllowedChListe + "," + notAllowedChargen[i];
                }
            }

            Messages.ZeigeMeldung(5289, notAllowedChListe);

            _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
            _aktuelleBelegPosition = null;

            return retResult;
        }

        /// <summary>
        /// Collects the serial numbers of the first reference and validates each one against the
        /// document for the position's article. It stops at the first failure. The failure text
        /// comes back through serienveranwortlich, with '|' turned into line breaks for the message
        /// box, and the position is then removed. An empty serial list passes.
        /// </summary>
        private void chekSeriennummer(BelegPosition pos)
        {
            if (pos == null) return;

            bool istValide = true;
            ArrayList snListe = new ArrayList();
            BelegPositionReferenz posRef;
            BelegPositionReferenzSN posSN;
            string serienveranwortlich = "";

            if (pos.Artikel == null) return;
            if (!pos.Artikel.IsInitialize) return;
            if (pos.Artikel.Nachweispflicht == 0) return;

            posRef = pos.BelPosReferenzListe[0];

            for (int i = 0; i < posRef.BelPosReferenzSnListe.Count; i++)
            {
                posSN = posRef.BelPosReferenzSnListe[i];
                snListe.Add(posSN.Seriennummer);
            }

            for (int i = 0; i < snListe.Count; i++)
            {
                // The loop stops at the first invalid number, so the text shown belongs to that
                // number.
                istValide = _session.aktuellerBeleg.ValidateSeriennummer(pos.Artikelnummer, (string)snListe[i], out serienveranwortlich);
                if (!istValide) break;
            }

            if (!istValide)
            {
                MessageBox.Show(serienveranwortlich.Replace("|", "\n"), "belnetor");
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index); 
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// PruefPalInBest selects both the trigger and the reaction. Values 1 to 3 act when the
        /// pallet is not in stock, and 4 to 6 act when it is. Within each group the reactions are:
        /// ask and delete on any answer other than Yes, inform and delete, or inform only. Any
        /// other combination keeps the position silently. With mode 2, a pallet not in stock gets
        /// 5159 and is removed, while a pallet in stock passes.
        /// </summary>
        private void chekPaletteBestand(Palette pal)
        {
            if (_session == null) return;
            if (pal == null) return;
            if (!pal.IsInitialize) return;
            if (_aktuelleBelegPosition == null) return;
            if (_session.aktuellerBeleg.Belegart.PruefPalInBest == 0) return;

            DialogResult antw;

            if (pal.IstInBestand == false && _session.aktuellerBeleg.Belegart.PruefPalInBest == 1)
            {
                antw = Messages.ZeigeMeldung(5150, pal.Versandeinheit.ToString());
                if (antw != DialogResult.Yes)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                }
            }
            else if (pal.IstInBestand == false && _session.aktuellerBeleg.Belegart.PruefPalInBest == 2)
            {
                Messages.ZeigeMeldung(5159, pal.Versandeinheit.ToString());
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                _aktuelleBelegPosition = null;
            }
            else if (pal.IstInBestand == false && _session.aktuellerBeleg.Belegart.PruefPalInBest == 3)
            {// Meldung
                Messages.ZeigeMeldung(5165, pal.Versandeinheit.ToString());
            }
            else if (pal.IstInBestand == true && _session.aktuellerBeleg.Belegart.PruefPalInBest == 4)
            {
                antw = Messages.ZeigeMeldung(5192, pal.Versandeinheit.ToString());
                if (antw != DialogResult.Yes)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                }
            }
            else if (pal.IstInBestand == true && _session.aktuellerBeleg.Belegart.PruefPalInBest == 5)
            {
                Messages.ZeigeMeldung(5191, pal.Versandeinheit.ToString());
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                _aktuelleBelegPosition = null;
            }
            else if (pal.IstInBestand == true && _session.aktuellerBeleg.Belegart.PruefPalInBest == 6)
            {// Meldung
                Messages.ZeigeMeldung(5165, pal.Versandeinheit.ToString());
            }
        }

        /// <summary>
        /// Applies only to IstChargenWareneinsatz documents with auto sync and a pallet that is not
        /// a mixed pallet. It checks whether the master position's article is a resource of the
        /// order given by ChargeWareneinsatz.FABelID. If it is not, the user is asked and the
        /// position is removed on any answer other than Yes.
        /// </summary>
        private void chekPaletteInPPSResourceListe(Palette pal)
        {
            if (_session == null) return;
            if (pal == null) return;
            if (!pal.IsInitialize) return;
            if (_aktuelleBelegPosition == null) return;

            if (!_session.aktuellerBeleg.Belegart.IstChargenWareneinsatz) return;
            if (!_autoSync) return;
            if (pal.IstMischpalette()) return;

            string query = "SELECT RessourceNummer FROM KHKPpsFaBelegePositionen " +
                            "WHERE BelID = " + _session.aktuellerBeleg.ChargeWareneinsatz.FABelID.ToString() +
                            " AND Mandant = " + _mandantId.ToString() +
                            " AND RessourceNummer = " + Tools.Str2Sql(pal.MasterPosition.Artikelnummer);

            string artikelnummervonRessource = string.Empty;
            bool artikelInRessourceVorhanden = false;
            bool onlineConnectionExist = true;
            DataSet dsFaBelRessPos = _dbManager.GetDataSetFromPublisher(query, "KHKPpsFaBelegePositionen");

            // A null DataSet is treated as a lost connection. If the user then answers Yes to
            // 5151, _autoSync is switched off. That makes this method and both checkSollMenge
            // methods return early from then on. No resource verdict is drawn from a failed query.
            if (dsFaBelRessPos == null)
            {
                if (Messages.ZeigeMeldung(5151, "") == DialogResult.Yes)
                {
                    _autoSync = false;
                }
                onlineConnectionExist = false;
            }

            // Any returned row counts as a match, even when RessourceNummer is DBNull.
            if (dsFaBelRessPos != null && dsFaBelRessPos.Tables[0].Rows.Count > 0)
            {
                if (!dsFaBelRessPos.Tables[0].Rows[0].IsNull("RessourceNummer"))
                {
                    artikelnummervonRessource = (string)dsFaBelRessPos.Tables[0].Rows[0][0];
                }
                else
                {
                    artikelnummervonRessource = string.Empty;
                }
                artikelInRessourceVorhanden = true;
            }

            if (onlineConnectionExist && !artikelInRessourceVorhanden)
            {
                if (Messages.ZeigeMeldung(5185) != DialogResult.Yes)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                }
            }
        }

        #endregion

        #region Prüfmethoden more Malig

        /// <summary>
        /// Opens the stock dialog automatically for a non-Soll Belegart whose stock dialog key is
        /// LagerpltazbestandPalette. Cancel removes the current position; any other result keeps
        /// it.
        /// </summary>
        private void openPaletteBestandAutomatisch(BelegPosition pos)
        {
            if (_session == null) return;
            if (pos == null) return;
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg) return;

            if (_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog != Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandPalette) return;

            DialogResult antw = this.showBestandDialog(pos);
            if (antw == DialogResult.Cancel)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// Behaves like openPaletteBestandAutomatisch, but only for the
        /// LagerpltazbestandVaterpalette key. Because the two keys differ, at most one of the two
        /// methods opens the dialog for a given Belegart.
        /// </summary>
        private void openVaterPalettebestandAutomatisch(BelegPosition pos)
        {
            if (_session == null) return;
            if (pos == null) return;
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg) return;

            if (_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog != Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandVaterpalette) return;

            DialogResult antw = this.showBestandDialog(pos);
            if (antw == DialogResult.Cancel)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                _aktuelleBelegPosition = null;
            }
        }

        #endregion
    }
}
