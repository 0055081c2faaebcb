/*
 * Keeps a company's pallets in memory and writes them back inside the current transaction of the
 * main connection. GetPaletteStamm, GetPalette and GetNewPalette register each pallet they return,
 * and AddPalPosReference2PpsRm attaches a pallet position to a feedback and registers that
 * feedback. Prepare marks the pallets named by registered feedbacks as in stock. Execute then
 * inserts or updates every registered pallet with its positions, so changes to returned pallets
 * must be made before Execute.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using belnetor.Shared.Data;
using Dapper;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Pps.RueckmeldungEngine;
using Sagede.OfficeLine.Wawi.LagerEngine;

namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// Reads, creates and saves pallets of a company; the pallets it handed out are saved by
    /// Execute (inside the caller's transaction).
    /// </summary>
    public class PalettenManager
    {
        /// <summary>Key in Rueckmeldung.DcmProperties of the pallet position a feedback belongs to.</summary>
        public const string DcmKeyPalPosReference = "belnetorPalPosReference";

        /// <summary>
        /// Every pallet handed out by the Get methods; Execute saves exactly these.
        /// </summary>
        readonly List<PaletteItem> _paletten = new List<PaletteItem>();
        /// <summary>
        /// Feedbacks registered by AddPalPosReference2PpsRm and read by Prepare.
        /// </summary>
        readonly List<Rueckmeldung> _rueckmeldungen = new List<Rueckmeldung>();

        public PalettenManager(Mandant man, BehaviorConfig behavior) : this(man, behavior, null, null, null, null, null) { }

        public PalettenManager(Mandant man, BehaviorConfig behavior, string mitarbeiternummer, string arbeitsplatz, string vorgang, string schicht, string bemerkung)
        {
            Mandant = man;
            // A null behavior gets a default BehaviorConfig.
            Behavior = behavior ?? new BehaviorConfig();
            Mitarbeiternummer = mitarbeiternummer;
            Arbeitsplatz = arbeitsplatz;
            Vorgang = vorgang;
            Schicht = schicht;
            Bemerkung = bemerkung;
        }

        public Mandant Mandant { get; }
        public BehaviorConfig Behavior { get; }
        public string Mitarbeiternummer { get; }
        public string Arbeitsplatz { get; }
        public string Vorgang { get; }
        public string Schicht { get; }
        public string Bemerkung { get; }

        /// <summary>
        /// Read again on each use, so statements run in whatever transaction the connection holds
        /// at that moment.
        /// </summary>
        System.Data.IDbConnection Conn => Mandant.MainDevice.GenericConnection.Connection;
        System.Data.IDbTransaction Trans => Mandant.MainDevice.GenericConnection.Transaction;

        /// <summary>
        /// The pallet with its positions; null when there is none.
        /// </summary>
        public PaletteItem GetPaletteStamm(long versandeinheit, short belegjahr)
        {
            // Deleted pallets (IstGeloescht) are not found.
            var pal = DapperIntegration.QueryWithUserFields<PaletteItem>(Conn, "select * from abaPaletten where Mandant = @Mandant and Versandeinheit = @versandeinheit and BelegJahr = @belegjahr and IstGeloescht = 0",
                new { Mandant = Mandant.Id, versandeinheit, belegjahr }, Trans, true).FirstOrDefault();
            if (pal == null) return null;
            pal.Positionen.AddRange(DapperIntegration.QueryWithUserFields<PalettePosItem>(Conn, "select * from abaPalettenPos where Mandant = @Mandant and PalID = @PalID order by Position",
                new { Mandant = Mandant.Id, pal.PalID }, Trans, true));
            // Every call registers the loaded instance for Execute, even if the same pallet was
            // loaded before.
            _paletten.Add(pal);
            return pal;
        }

        public PaletteItem GetPalette(long versandeinheit, short belegjahr)
        {
            var pal = GetPaletteStamm(versandeinheit, belegjahr);
            // Unlike GetPaletteStamm, a missing pallet is an error here.
            if (pal == null) throw new KeyNotFoundException($"Versandeinheit {versandeinheit}/{belegjahr} nicht vorhanden");
            return pal;
        }

        /// <summary>
        /// A new pallet; shipping unit 0 gets the next number of the company.
        /// </summary>
        public PaletteItem GetNewPalette(long versandeinheit, short belegjahr, string maschinenNr)
        {
            // Nothing is written yet; Execute finds no row for the new PalID and inserts one. A
            // shipping unit of 0 or below draws a new number, and any positive one is kept.
            var pal = new PaletteItem
            {
                Mandant = Mandant.Id,
                PalID = Mandant.GetTan("abaPaletten"),
                Versandeinheit = versandeinheit > 0 ? versandeinheit : Mandant.GetTan("abaPaletten.Versandeinheit"),
                Belegjahr = belegjahr,
                MaschinenNr = maschinenNr,
                Mitarbeiternummer = Mitarbeiternummer,
                UserDefinedFields = UserDefinedFieldsProvider.GetUserDefinedFields(Conn, Trans, "abaPaletten")
            };
            _paletten.Add(pal);
            return pal;
        }

        /// <summary>
        /// Links a feedback to the pallet position it reports; the feedback books to the bin when
        /// asked and it has none yet.
        /// </summary>
        public void AddPalPosReference2PpsRm(PalPosReference palPos, Rueckmeldung rueckmeldung, int? auftragZaehlerposNr, int lagerplatzId, bool lagerplatzSetzen = true)
        {
            // PalettenDataPps.Insert reads the reference back under this key.
            rueckmeldung.DcmProperties.ObjectValues[DcmKeyPalPosReference] = palPos;
            // When asked, and only if the feedback has no bin yet, it gets a single bin line for
            // lagerplatzId with the feedback's quantity as both quantity and base quantity.
            if (lagerplatzSetzen && (rueckmeldung.Lagerplaetze == null || rueckmeldung.Lagerplaetze.Count == 0))
                rueckmeldung.Lagerplaetze = new LagerPositionCollection { new LagerPosition { PlatzHandle = lagerplatzId, PlatzId = lagerplatzId, Menge = rueckmeldung.Menge, MengeBasis = rueckmeldung.Menge } };
            _rueckmeldungen.Add(rueckmeldung);
        }

        /// <summary>
        /// Pallets with reported positions go into stock.
        /// </summary>
        public void Prepare(object parameter)
        {
            // Takes the pallet id of each registered feedback; only pallets registered through the
            // Get methods are marked.
            var palIds = _rueckmeldungen.Select(r => ((PalPosReference)r.DcmProperties.ObjectValues[DcmKeyPalPosReference]).PalID).ToList();
            foreach (var pal in _paletten.Where(p => palIds.Contains(p.PalID)))
                pal.IstInBestand = true;
        }

        /// <summary>
        /// Saves the pallets and their positions.
        /// </summary>
        public void Execute()
        {
            foreach (var pal in _paletten)
            {
                // A pallet exists when a row with its company and id is found, so new pallets are
                // inserted and loaded ones updated.
                var exists = Conn.ExecuteScalar<int>("select count(*) from abaPaletten where Mandant = @Mandant and PalID = @PalID", new { pal.Mandant, pal.PalID }, Trans) > 0;
                var p = Parameters(new
                {
                    Mandant = Mandant.Id, pal.PalID, pal.Versandeinheit, BelegJahr = pal.Belegjahr, pal.MaschinenNr, pal.SchichtID, pal.RFID, pal.LagerplatzID,
                    pal.Herstellungsdatum, pal.ProdAuftragNr, IstAnbruchPalette = Flag(pal.IstAnbruchPalette), IstInBestand = Flag(pal.IstInBestand), pal.LadungstraegerID,
                    pal.Taragewicht, pal.Bruttogewicht, pal.FreigabeStatus, pal.Mitarbeiternummer, pal.Langtext, pal.GedrucktDatum, pal.GescanntDatum,
                    IstScanVerarbeitet = Flag(pal.IstScanVerarbeitet), IstScanVerarbeitetFehler = Flag(pal.IstScanVerarbeitetFehler), pal.ScanVerarbeitetMeldung,
                    IstVerarbeitet2Fertigmeldung = Flag(pal.IstVerarbeitet2Fertigmeldung), IstGeloescht = Flag(pal.IstGeloescht)
                });
                Save("abaPaletten", "PalID", exists, p, pal.UserDefinedFields);
                foreach (var pos in pal.Positionen)
                {
                    // Written into each position so the saved row points at this pallet.
                    pos.PalID = pal.PalID;
                    // A position without an id is new: it draws an id here and is inserted. The id
                    // stays on the object, so a second Execute updates the row.
                    var posExists = pos.PalPosID > 0;
                    if (!posExists) pos.PalPosID = Mandant.GetTan("abaPalettenPos");
                    // StID repeats the position number, and each position row also stores the
                    // pallet's Versandeinheit and Belegjahr.
                    var pp = Parameters(new
                    {
                        Mandant = Mandant.Id, pal.Versandeinheit, pal.Belegjahr, StID = pos.Position, pos.PalPosID, pos.PalID, pos.Position, pos.Artikelnummer, pos.AuspraegungID, Menge = pos.Menge ?? 0,
                        MengeBasis = pos.MengeBasis ?? 0, pos.Mengeneinheit, pos.Charge, pos.Gewicht
                    });
                    Save("abaPalettenPos", "PalPosID", posExists, pp, pos.UserDefinedFields);
                }
            }
        }

        void Save(string table, string idColumn, bool update, DynamicParameters p, UserDefinedFields udf)
        {
            var names = p.ParameterNames.ToList();
            for (int i = 0; i < (udf?.Count ?? 0); i++)
            {
                names.Add(udf[i].Name);
                p.Add(udf[i].Name, udf[i].Value);
            }
            // The id column and Mandant are left out of the set list because they form the where
            // clause.
            var sql = update
                ? "update " + table + " set " + string.Join(", ", names.Where(n => n != idColumn && n != "Mandant").Select(n => "[" + n + "] = @" + n)) + " where Mandant = @Mandant and " + idColumn + " = @" + idColumn
                : "insert into " + table + " (" + string.Join(", ", names.Select(n => "[" + n + "]")) + ") values (" + string.Join(", ", names.Select(n => "@" + n)) + ")";
            Conn.Execute(sql, p, Trans);
        }

        static DynamicParameters Parameters(object values)
        {
            var p = new DynamicParameters();
            // Each property of the anonymous object becomes a parameter of the same name, which
            // Save also uses as the column name.
            foreach (var pi in values.GetType().GetProperties()) p.Add(pi.Name, pi.GetValue(values));
            return p;
        }

        static short Flag(bool value)
        {
            return (short)(value ? -1 : 0);
        }
    }
}
