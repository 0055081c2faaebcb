/*
 * Imports pending applicator palette records one at a time under a named semaphore, turning each
 * into a saved palette and printing it unless the record asks to skip printing. Execute loads the
 * records, calls ImportItem for each, and writes the outcome back to the record whether the import
 * worked or threw. The first failure ends the run. ImportItem finds or creates the palette,
 * resolves article and variant, prepares missing batches, fills the palette, and saves batches and
 * palette in one transaction before raising PaletteCreated. Palettes from a workplace with finish
 * scanning are left unprocessed so that VerarbeitenJobPpsFM can pick them up.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using belnetor.RENROZO.Paletten;
using belnetor.RENROZO.Paletten.Data;
using belnetor.Sage100.Integration;
using belnetor.Sage100.Integration.Data;
using belnetor.Shared.Data;

using Sagede.Core.MultiUser;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs
{
    /// <summary>
    /// Payload of PaletteCreated, built by ImportItem after Save has committed; it carries the
    /// mandant and the manager that saved the palette.
    /// </summary>
    public class PaletteCreatedEventArgs
    {
        public Mandant Mandant { get; }

        public PalettenManager PalettenManager { get; }

        PaletteItem Palette { get; }

        public PaletteCreatedEventArgs(Mandant man, PalettenManager palManager, PaletteItem palette)
        {
            Mandant = man;
            PalettenManager = palManager;
            Palette = palette;
        }
    }

    public class ApplicatorJob : PrepareExecuteProcessBase
    {
        public delegate void PaletteCreatedEventHandler(object sender, PaletteCreatedEventArgs e);
        /// <summary>
        /// Raised once for each saved palette after the commit. Handlers run inside ImportItem's
        /// try, so an exception from a handler reaches Execute, which marks that record as failed
        /// even though its palette is already stored.
        /// </summary>
        public event PaletteCreatedEventHandler PaletteCreated;
        /// <summary>
        /// Every ApplicatorJob requests the multi-user semaphore under this same name, so all
        /// instances compete for one lock.
        /// </summary>
        public const string SemaNameApplicatorImport = "Palettenimport vom Applikator";

        public ApplicatorJob(Mandant man) : base(man) { }

        /// <summary>
        /// Existing palettes may only be re-imported when the mandant setting equals Update; any
        /// other value makes ImportItem reject a record whose palette already exists.
        /// </summary>
        bool UpdateExistingPalette()
        {
            //250203942, // PAL_ApplikatorMitVorhandenenPaletten
            var ret = (LogopackImportVorhandenePalette)MandantPropertyManager.GetIntValue(Mandant.MainDevice.RealConnection(), Mandant.MainDevice.RealTransaction(),
                    Mandant.Id, 250203942);
            return ret == LogopackImportVorhandenePalette.Update;
        }

        public override void Execute()
        {
            // The semaphore is held until the whole try/finally, including meter removal, has
            // finished; if it cannot be acquired, AquireSemaphore throws and no record is read.
            using (AquireSemaphore())
            try
            {
                // Reads the pending records on the mandant's current connection and transaction;
                // with none the method returns at once, and the finally still calls DoMeterRemove.
                var ret = PalEtiApplikatorPalettenData.GetUnprocessed(Mandant.MainDevice.RealConnection(), Mandant.MainDevice.RealTransaction());
                if (ret.Count == 0)
                    return;

                Message.DoMeterInit(Properties.Resources.MessageProcessingApplicatorImport, ret.Count);

                foreach (var item in ret)
                {
                    PaletteItem palItem = null;

                    try
                    {
                        palItem = ImportItem(Mandant, item);
                        item.IstImportiert = true;
                        // IstAenderungImportiert is set only for records marked as changed, so the
                        // applied change is recorded separately from the import itself.
                        if (item.IstGeaendert) item.IstAenderungImportiert = true;
                        Message.DoMeterUpdate();
                    }
                    catch (Exception ex)
                    {
                        // On failure the record gets the error flag and the exception text, and
                        // the exception is rethrown, which ends the loop; later records are not
                        // touched in this run.
                        item.IstFehler = true;
                        item.IstImportiert = false;
                        item.Meldungen = ex.Message;
                        throw;
                    }
                    finally
                    {
                        // Runs on success and on failure, so the record's flags are stored before
                        // any exception leaves Execute.
                        PalEtiApplikatorPalettenData.UpdateImport(Mandant.MainDevice.RealConnection(), Mandant.MainDevice.RealTransaction(), item);
                    }

                    // ImportItem is virtual; a null result from an override skips printing while
                    // the record still counts as imported.
                    if (palItem is null)
                        continue;

                    if (!item.IgnoreDruck)
                    {
                        Print(item, palItem);
                    }
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                Message.DoMeterRemove();
            }
        }

        /// <summary>
        /// Uses a fresh PalettenPrintManager per palette; PrintPrepare runs first because it adds
        /// the palette and executes the manager with the current user's employee number.
        /// </summary>
        private void Print(PalEtiApplikatorPalettenItem appItem, PaletteItem pal)
        {
            var palPrint = new PalettenPrintManager();
            PrintPrepare(Mandant, Mandant.GetMitarbeiternummer(Mandant.Benutzer.Name), pal, palPrint, appItem);
            Print(Mandant, palPrint);

        }
        public virtual belnetor.RENROZO.Paletten.PaletteItem ImportItem(Mandant man, PalEtiApplikatorPalettenItem appItem)
        {
            try
            {
                var conn = Mandant.MainDevice.RealConnection();
                var trans = Mandant.MainDevice.RealTransaction();
                var manId = Mandant.Id;
                // The clone supplies Belegjahr, Artikelnummer and MaschinenNr for creating the
                // palette and resolving the article; a missing or zero Belegjahr on the clone
                // falls back to the mandant year.
                var item = appItem.Clone();
                if (!item.Belegjahr.HasValue || item.Belegjahr == 0) item.Belegjahr = DateFunctions.ManJahr;
                var palManager = new PalettenManager(man, new BehaviorConfig(), man.GetMitarbeiternummer(null), null, "ApplicatorImport", null, "");
                // The original record only gets the mandant year when its Versandeinheit is above
                // 0. Example: Versandeinheit 0 with no Belegjahr leads to GetPaletteStamm(0, 0).
                if (appItem.Versandeinheit > 0 && (!appItem.Belegjahr.HasValue || appItem.Belegjahr == 0)) appItem.Belegjahr = DateFunctions.ManJahr;
                var pal = palManager.GetPaletteStamm(appItem.Versandeinheit, appItem.Belegjahr.GetValueOrDefault());
                // An existing palette is rejected unless updating is allowed, and even then it is
                // rejected once either processing flag is set; only a missing palette leads to
                // GetNewPalette.
                if (pal != null && !UpdateExistingPalette())
                    throw new ArgumentException($"Versandeinheit {appItem.Versandeinheit} bereits vorhanden");
                if (pal != null && (pal.IstVerarbeitet2Fertigmeldung || pal.IstScanVerarbeitet))
                    throw new ArgumentException($"Versandeinheit {appItem.Versandeinheit} bereits IstScanVerarbeitet oder IstVerarbeitet2Fertigmeldung");
                if (pal is null)
                    pal = palManager.GetNewPalette(item.Versandeinheit, item.Belegjahr.GetValueOrDefault(), item.MaschinenNr);

                // Artikelnummer is tried first as an article number and, if no article matches, as
                // the EAN of a variant whose article is then loaded; failure either way throws the
                // same message.
                var artikel = ArtikelData.Get(conn, trans, manId, item.Artikelnummer, true);
                ArtikelVariantItem variante = null;
                if (artikel is null)
                {
                    variante = ArtikelData.GetVarianteByEAN(conn, trans, manId, item.Artikelnummer);
                    if (variante is null)
                        throw new ArgumentException(string.Format(Properties.Resources.ErrorInitArtikelOrEANNummerFailed, item.Artikelnummer));
                    artikel = ArtikelData.Get(conn, trans, manId, variante.Artikelnummer, true);
                }
                if (artikel is null)
                    throw new ArgumentException(string.Format(Properties.Resources.ErrorInitArtikelOrEANNummerFailed, item.Artikelnummer));
                // When the article was found directly, the variant is the one whose AuspraegungID
                // matches the record's.
                if (variante is null)
                    variante = artikel.Varianten.FirstOrDefault(e => e.AuspraegungID == appItem.AuspraegungID);

                var palettenConfig = artikel.ToPalettenConfig(variante);
                // Batches are prepared with the palette's SchichtID before the palette is changed;
                // only batches not yet stored are returned, and Save inserts them later.
                var chargen2Insert = InitChargen2Create(conn, trans, manId, artikel, variante.AuspraegungID, appItem, pal.SchichtID);
                // A new SSCC-96 RFID is generated from PalID on every import, including when an
                // existing palette is updated.
                pal.RFID = RFID.GenerateSSCC96(conn, trans, manId, pal.PalID);
                pal.LagerplatzID = appItem.PlatzID;
                pal.Herstellungsdatum = appItem.Herstellungsdatum;
                pal.ProdAuftragNr = appItem.ProdAuftragNr;
                pal.MaschinenNr = appItem.MaschinenNr;
                pal.IstAnbruchPalette = appItem.IstAnbruchPalette;
                appItem.UserDefinedFields.CopyTo(pal.UserDefinedFields);
                // Only the first position is used. A palette without positions gets one for this
                // article and variant with fresh user-defined fields; otherwise position 0 is
                // reused.
                var palPos = pal.Positionen.Count == 0 ?
                    pal.AddPosition(artikel, variante.AuspraegungID, 0, UserDefinedFieldsProvider.GetUserDefinedFields(man.MainDevice.RealConnection(), 
                    man.MainDevice.RealTransaction(), new PalettePosItem().UserDefinedFieldsClassName)) : pal.Positionen[0];
                
                // The position receives a fresh set of user-defined fields here, and the record's
                // values are copied onto that set later, after the quantity is set.
                palPos.UserDefinedFields = UserDefinedFieldsProvider.GetUserDefinedFields(man.MainDevice.RealConnection(), man.MainDevice.RealTransaction(), palPos.UserDefinedFieldsClassName);
                // Load-carrier data is first set from what is stored for the palette. A load
                // carrier named on the record then replaces it, and an unknown name throws.
                PaletteLadungstraegerData.SetLadungstraeger(conn, trans, manId, pal);
                if (!string.IsNullOrWhiteSpace(appItem.Ladungstraeger))
                {
                    var lad = LadungstraegerData.Get(conn, trans, manId, appItem.Ladungstraeger);
                    if (lad is null)
                        throw new NullReferenceException(string.Format(Properties.Resources.ErrorObjectInitFailed, "Ladungstraeger", appItem.Ladungstraeger));
                    pal.SetLadungstraeger(lad);
                }
                // The quantity comes from the record, calculated against this position, before
                // Calculate(true) recomputes the palette.
                palPos.SetMenge(appItem.ToMengePositionItem(new PalMengenCalculator(palPos)));
                appItem.UserDefinedFields.CopyTo(palPos.UserDefinedFields);
                pal.Calculate(true);
                pal.IstInBestand = false;
                // Wenn die Maschine einen Fertigscan hat, dann ScanVerarbeitet und IstVerarbeitet2Fertigmeldung auf 0 stellen. darüber wird die Palette später von KHK Paletten Pps FMScan verarbeitet.
                if (ArbeitsplatzData.ArbeitsplatzFertigscannen(man, item.MaschinenNr))
                {
                    // USER_IgnoreVerarbeiten counts as false when it is absent or null. When it is
                    // true, both flags are set, so the scan-processing query, which requires
                    // IstScanVerarbeitet = 0, never selects this palette.
                    bool ignoreVerarbeiten = false;
                    if (appItem.UserDefinedFields.Contains("USER_IgnoreVerarbeiten"))
                    {
                        ignoreVerarbeiten = appItem.UserDefinedFields["USER_IgnoreVerarbeiten"].GetValue<bool>() ?? false;
                    }
                    if (!ignoreVerarbeiten)
                    {
                        // GescanntDatum takes the manufacturing date because
                        // GetPaletten2Verarbeiten only selects palettes with a GescanntDatum after
                        // the zero date.
                        pal.GescanntDatum = pal.Herstellungsdatum;
                        pal.IstScanVerarbeitet = false;
                        pal.IstVerarbeitet2Fertigmeldung = false;
                    }
                    else
                    {
                        pal.IstScanVerarbeitet = true;
                        pal.IstVerarbeitet2Fertigmeldung = true;
                    }
                }
                if (appItem.UserDefinedFields.Contains("USER_Hinweis"))
                {
                    pal.Langtext = appItem.UserDefinedFields["USER_Hinweis"].GetString();
                }

                // The release status is initialised from the palette and the batches to be
                // inserted, before anything is written.
                PaletteDataFunctions.InitFreigabeStatus(conn, trans, manId, "", pal, chargen2Insert);

                Save(man, palManager, chargen2Insert);
                PaletteCreated?.Invoke(this, new PaletteCreatedEventArgs(man, palManager, pal));
                return pal;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Adds only this palette and executes the print manager for the given employee number;
        /// aplItem is not read here.
        /// </summary>
        public virtual void PrintPrepare(Mandant man, string mitarbeiterNummer, PaletteItem pal, PalettenPrintManager palPrint, PalEtiApplikatorPalettenItem aplItem)
        
        {
            palPrint.AddPaletten(man, new List<PaletteItem> { pal }, true);
            palPrint.Execute(man, mitarbeiterNummer);
        }
        public virtual void Print(Mandant man, PalettenPrintManager palPrint)
        {
            palPrint.Print(man, false);
        }
        /// <summary>
        /// startedTrans is true only between a successful BeginTransaction and the commit, so the
        /// finally rolls back exactly when the batch insert, the palette execution or the commit
        /// threw; the exception still propagates.
        /// </summary>
        static void Save(Mandant man, PalettenManager palManager, List<belnetor.RENROZO.Chargen.ChargeItem> chargen2Insert)
        {
            bool startedTrans = false;
            try
            {
                man.MainDevice.GenericConnection.BeginTransaction();
                startedTrans = true;

                // Batches are inserted before palManager.Execute writes the palette, both inside
                // this transaction.
                belnetor.RENROZO.Chargen.ChargeData.Insert(man.MainDevice.RealConnection(), man.MainDevice.RealTransaction(), chargen2Insert);
                palManager.Execute();
                man.MainDevice.GenericConnection.CommitTransaction();
                startedTrans = false;
            }
            finally
            {
                if (startedTrans)
                    man.MainDevice.GenericConnection.RollbackTransaction();
            }
        }

        /// <summary>
        /// Returns new batch items only for the record's batches not yet stored for this article
        /// and variant; existing batches are skipped unchanged. Example: batches A and B with A
        /// stored give a list holding only B, and no batches give an empty list.
        /// </summary>
        static List<belnetor.RENROZO.Chargen.ChargeItem> InitChargen2Create(IDbConnection conn, IDbTransaction trans, short manId, ArtikelItem artikel, int auspraegungId, PalEtiApplikatorPalettenItem appItem, int? schichtId)
        {
            var ret = new List<belnetor.RENROZO.Chargen.ChargeItem>();
            foreach (var palCharge in appItem.Chargen)
            {
                var charge = belnetor.RENROZO.Chargen.ChargeData.Get(conn, manId, artikel.Artikelnummer, auspraegungId, palCharge.Charge, trans);
                if (charge is null)

                {
                    charge = new belnetor.RENROZO.Chargen.ChargeItem();
                    charge.UserDefinedFields = UserDefinedFieldsProvider.GetUserDefinedFields(conn, trans, charge.UserDefinedFieldsClassName);
                    charge.Mandant = manId;
                    charge.Charge = palCharge.Charge;
                    charge.Verfallsdatum = palCharge.Verfallsdatum;
                    charge.MaschinenNr = appItem.MaschinenNr;
                    charge.FaBelId = appItem.ProdAuftragNr;
                    charge.SchichtID = schichtId;
                    charge.Artikel = artikel.Artikelnummer;
                    charge.AuspraegungId = auspraegungId;
                    charge.Langtext = ".";
                    // The record's user-defined fields are copied first and the batch's own fields
                    // after them.
                    appItem.UserDefinedFields.CopyTo(charge.UserDefinedFields);
                    palCharge.UserDefinedFields.CopyTo(charge.UserDefinedFields);
                    belnetor.RENROZO.Chargen.FreigabeFunctions.InitFreigabeStatus(conn, trans, manId, artikel, charge);
                    ret.Add(charge);
                }
            }
            return ret;
        }

        /// <summary>
        /// Uses Instant lock mode; a failed acquisition throws OfficeLineException naming the
        /// semaphore.
        /// </summary>
        public virtual Semaphore AquireSemaphore()
        {
            var sema = Mandant.MultiUserServiceMain.AquireSemaphore(SemaNameApplicatorImport, "", Sagede.Core.MultiUser.SemaphoreLockMode.Instant);
            if (sema.Failed)
                throw new Sagede.OfficeLine.Shared.OfficeLineException($"Semaphore failed {SemaNameApplicatorImport}");
            return sema;
        }
        /// <summary>
        /// Prepare can be called before te AquireSemaphore -> no call to DB allowed
        /// </summary>
        public override void Prepare()
        {
            // Empty intentionally
        }
    }
}
