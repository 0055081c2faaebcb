/*
 * Turns scanned palettes into production feedback reports. Under the processing semaphore, Execute
 * lists the palettes ready for processing and handles each one separately, marking it processed or
 * failed. ProcessPalette builds one report per palette position and links each position to its
 * report through the PalettenManager. It then saves the reports, the palette changes and the link
 * rows in one transaction.
 */
using System;
using System.Linq;
using System.Collections.Generic;

using Sagede.OfficeLine.Pps.RueckmeldungEngine;

using belnetor.RENROZO.Paletten;
using belnetor.Sage100.Integration.Data;

using Sagede.OfficeLine.Engine;


namespace belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs
{
    public class VerarbeitenJobPpsFM : VerarbeitenJobBase
    {
        public VerarbeitenJobPpsFM(Mandant man) : base(man) { }


        public override void Execute()
        {
            // A failing palette does not stop the run: its error is stored and the loop continues.
            // UpdateOK sits inside the try, so a failure there also marks the palette as failed.
            using (AquireSemaphore())
            {
                var paletten = VerarbeitenJobData.GetPaletten2Verarbeiten(Mandant);
                if ( paletten.Count == 0) 
                    return;

                foreach (var pal in paletten)
                {
                    {
                        try
                        {
                            ProcessPalette(pal);
                            VerarbeitenJobData.UpdateOK(Mandant, pal);
                        }
                        catch (Exception ex)
                        {
                            VerarbeitenJobData.UpdateFailed(Mandant, pal, ex.Message);
                        }
                    }
                    
                }
            }
        }
        
        public void ProcessPalette(belnetor.RENROZO.Paletten.PaletteKey key)
        {
            // Uses the behaviour configuration for FM feedback, and the palette is loaded by its
            // key.
            var behavior = BehaviorConfigData.GetPpsRm(Mandant, "FM");
            var palManager = new PalettenManager(Mandant, behavior);
            var pal = palManager.GetPalette(key.Versandeinheit, key.Belegjahr);

            #region Rueckmeldungen erstellen
            var rueckmeldungen = new List<Rueckmeldung>();
            // Each position in the flattened list yields one report for the palette's production
            // order, with template number 6, the position's article and variant, and its quantity.
            foreach (var palpos in pal.Positionen.ToFlatList())
            {

                var artikel = Shared.Data.ArtikelData.Get(Mandant.MainDevice.RealConnection(), Mandant.MainDevice.RealTransaction(),
                    Mandant.Id, palpos.Artikelnummer, true);
                var variante = artikel.Varianten.FirstOrDefault(v => v.AuspraegungID == palpos.AuspraegungID);
                var rm = Sage100.Integration.Pps.RueckmeldungProvider.CreateRueckmeldung(Mandant, 
                    pal.ProdAuftragNr.GetValueOrDefault(), tplNr: 6, artikel: artikel, variante: variante, 
                    mengenPos: palpos.ToMengePosition());
                // Flags the report with belnetorRENROZOIgnoreDCM.
                rm.DcmProperties.ShortValues["belnetorRENROZOIgnoreDCM"] = -1;

                palManager.AddPalPosReference2PpsRm(palpos.ToPalPosReference(), 
                    rueckmeldung: rm, auftragZaehlerposNr: null, lagerplatzId: pal.LagerplatzID);
                rueckmeldungen.Add(rm);
            }
            #endregion
            // Prepare(null) runs after all references are added and before Save writes anything.
            palManager.Prepare(null);
            Save(palManager, rueckmeldungen);

        }

        /// <summary>
        /// Saves the reports first, then runs the palette manager, then inserts one link row per
        /// report. Any failure between begin and commit rolls back and reaches Execute, which
        /// records it on the palette.
        /// </summary>
        void Save(PalettenManager palManager, List<Rueckmeldung> rueckmeldungen)
        {
            bool startedTrans = false;
            try
            {
                Mandant.MainDevice.GenericConnection.BeginTransaction();
                startedTrans = true;

                Sage100.Integration.Pps.RueckmeldungProvider.SaveRueckmeldungen(Mandant, rueckmeldungen);
                palManager.Execute();
                rueckmeldungen.ForEach(r => PalettenDataPps.Insert(Mandant, r));
                Mandant.MainDevice.GenericConnection.CommitTransaction();
                startedTrans = false;
            }
            finally
            {
                if (startedTrans)
                    Mandant.MainDevice.GenericConnection.RollbackTransaction();
            }
        }

        public override void Prepare()
        {
        }
    }
}
