/*
 * Turns queued pallets into production finish confirmations and books them in one database
 * transaction. Execute takes a semaphore, loads the pallets waiting to be processed, and runs
 * ProcessPalette on each one. It then marks each pallet as done or failed. ProcessPalette builds a
 * finish report for the pallet's production order, links the pallet position and its storage place
 * to that report, and hands everything to Save.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using belnetor.RENROZO.Paletten;
using belnetor.Sage100.Integration.Pps;
using belnetor.Shared.Data;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Pps.Fertigungsauftrag;
using Sagede.OfficeLine.Pps.RueckmeldungEngine;
using Sagede.OfficeLine.Shared;
using Sagede.OfficeLine.Wawi.LagerEngine;
using belnetor.Sage100.Integration.Lager;
using belnetor.Shared.FromSage;
using Sagede.OfficeLine.Data;

namespace belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs {
  public class VerarbeitenJobPpsGesFm : VerarbeitenJobBase {
    public bool MitUnterbaugruppen { get; set; }

    public VerarbeitenJobPpsGesFm(Mandant man) : base(man) {
      var settings = man.PropertyManager.PropertiesAllUsers.GetInt16((int) PropertyDataDefault.PROP_PAL_PPSRM_MIT_UNTERBAUGRUPPEN);
      // The flag is true only when the stored setting equals AlleVerbraeucherFM; any other value,
      // including an unset one, leaves subassemblies out.
      MitUnterbaugruppen = settings == (Int16) UnterbauGruppenFMAuswahl.AlleVerbraeucherFM;
    }

    public override void Execute() {
      using (AquireSemaphore()) {
        var versandEinheiten = VerarbeitenJobData.GetPaletten2Verarbeiten(Mandant);
        // The using block still releases the semaphore on this early return.
        if (versandEinheiten.Count == 0) return;

        foreach (var versandEinheit in versandEinheiten) {
          // Each pallet is handled on its own: an exception marks only that pallet as failed, with
          // the exception message, and the loop moves on to the next one.
          try {
            ProcessPalette(versandEinheit);

            VerarbeitenJobData.UpdateOK(Mandant, versandEinheit);
          } catch (Exception ex) {
            VerarbeitenJobData.UpdateFailed(Mandant, versandEinheit, ex.Message);
          }
        }
      }
    }

    public void ProcessPalette(PaletteKey key) {
      // GFM zur PPSRM-Schnittstelle erstellen
      var rueckmeldungen = new List<Rueckmeldung>();
      var behaviorConfig = BehaviorConfigData.GetPpsRm(Mandant, "FM");
      var palManager = new PalettenManager(Mandant, behaviorConfig, null, null, null, null, null);
      var palItem = palManager.GetPaletteStamm(key.Versandeinheit, key.Belegjahr);
      // A pallet must hold exactly one position; otherwise it is marked failed before anything is
      // booked.
      if (palItem.Positionen.Count != 1) throw new OfficeLineException("Versandeinheit: " + palItem.CollectionKey + " Positionen anzahl ungleich 1");
      foreach (var palPos in palItem.Positionen.ToFlatList()) {
        var faBeleg = FertigungsAuftragProvider.Get(Mandant, palItem.ProdAuftragNr ?? 0);
        var GFM = new GesamtFm(Mandant) {
          MitUnterbaugruppenFertigmelden = MitUnterbaugruppen
        };
        GFM.Config.MaterialZugangArt = Rueckmeldung.MaterialZugangArten.InFertigungBuchen;
        // A missing base quantity counts as 0 and is converted to the stock unit.
        var menge = new PalMengenCalculator(palPos).GetMenge(palPos.MengeBasis.GetValueOrDefault(), ArtikelMengenart.Lager, false);
        GFM.Prepare(faBeleg, menge, faBeleg.ArtikelItem(Mandant), faBeleg.ArtikelVariant(Mandant));
        var rueckmeldungFm = GFM.Rueckmeldungen.FirstOrDefault(r => r.BelegHandle == faBeleg.BelegHandle && r.RueckmeldungTyp == (int) RueckmeldungType.RUM_Fertigmeldung);
        // If no finish report matches this order's handle, the exception ends up as the failure
        // message for the pallet.
        if (rueckmeldungFm == null) throw new Exception("No Fertigmeldung generated check GesamtFM!");
        var lagerPos = palPos.ToMengePosition().ToLagerPosition();
        lagerPos.Menge = menge;
        rueckmeldungFm.Lagerplaetze = new LagerPositionCollection { lagerPos };
        rueckmeldungFm.DcmProperties.ShortValues["belnetorRENROZOIgnoreDCM"] = -1;
        rueckmeldungen.Add(rueckmeldungFm);

        palManager.AddPalPosReference2PpsRm(palPos.ToPalPosReference(), rueckmeldungFm, null, lagerPos.PlatzHandle, false);
        palManager.Prepare(null);
        Save(GFM, palManager, rueckmeldungen);
      }
    }

    private void Save(GesamtFm gesFm, PalettenManager palManager, List<Rueckmeldung> rueckmeldungen) {
      // This flag is true while the transaction is open and not yet committed. It lets finally
      // roll back whenever any step throws.
      bool commited = false;
      try {
        Mandant.MainDevice.GenericConnection.BeginTransaction();
        commited = true;

        // The finish report is executed first, then the pallet bookings, then the stored report
        // records.
        gesFm.Execute();
        palManager.Execute();
        rueckmeldungen.ForEach(r => PalettenDataPps.Insert(Mandant, r));
        Mandant.MainDevice.GenericConnection.CommitTransaction();
        commited = false;
      } finally {
        if (commited)
          Mandant.MainDevice.GenericConnection.RollbackTransaction();
      }
    }

    /// <summary>
    /// This job needs no preparation step.
    /// </summary>
    public override void Prepare() { }
  }
}
