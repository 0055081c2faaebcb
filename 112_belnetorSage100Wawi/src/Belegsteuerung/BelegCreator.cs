/*
 * Turns the rows of a named view into documents. Prepare loads the company's rows ordered by
 * document kind, account and source id, and Execute groups them by kind and account. Each group
 * becomes one document with one article line per row. It is saved in its own transaction together
 * with one abaBelegSteuerungErstellt row per source row, and its handle is added to Belege. A
 * failing group is rolled back and stops the run, while groups saved before it stay committed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using belnetor.Sage100.Integration;
using belnetor.Sage100.Integration.Data;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;
using Sagede.OfficeLine.Wawi.Basic;
using Sagede.OfficeLine.Wawi.BelegEngine;
using Sagede.OfficeLine.Wawi.Tools;

namespace belnetor.Sage100.Wawi.Belegsteuerung
{
    /// <summary>
    /// Makes documents of one kind from the rows of a document-control view: one document per
    /// document kind (Belegkennzeichen) and account, one line per row. Each document is saved with
    /// the note of its rows (abaBelegSteuerungErstellt) in one transaction.
    /// </summary>
    public class BelegCreator : PrepareExecuteProcessBase
    {
        /// <summary>
        /// Without a message, the Message property keeps its previous value.
        /// </summary>
        public BelegCreator(Mandant man, string queryName, Erfassungsart erfassungsart, Message message) : base(man)
        {
            QueryName = queryName;
            Erfassungsart = erfassungsart;
            if (message != null) Message = message;
        }

        public string QueryName { get; }
        public Erfassungsart Erfassungsart { get; }
        public List<BelegSteuerungItem> Items { get; private set; } = new List<BelegSteuerungItem>();
        public List<int> Belege { get; } = new List<int>();

        /// <summary>
        /// Reads the view's rows of the company.
        /// </summary>
        public override void Prepare()
        {
            // The view name becomes part of the statement, so it must name a view with a Mandant
            // column and the columns of BelegSteuerungItem.
            Items = Mandant.MainDevice.Query<BelegSteuerungItem>("select * from [" + QueryName + "] where Mandant = @Mandant order by Belegkennzeichen, Konto, QuellID",
                new { Mandant = Mandant.Id }).ToList();
        }

        public override void Execute()
        {
            // Example: rows with kind A and accounts 1000, 1000 and 2000 give two documents, the
            // first with two lines. Groups keep the order of the sorted rows.
            var gruppen = Items.GroupBy(i => new { i.Belegkennzeichen, i.Konto }).ToList();
            if (gruppen.Count == 0) return;
            Message.DoMeterInit(QueryName, gruppen.Count);
            try
            {
                foreach (var gruppe in gruppen)
                {
                    Belege.Add(CreateBeleg(gruppe.Key.Belegkennzeichen, gruppe.Key.Konto, gruppe.ToList()));
                    Message.DoMeterUpdate();
                }
            }
            finally
            {
                Message.DoMeterRemove();
            }
        }

        int CreateBeleg(string kennzeichen, string konto, List<BelegSteuerungItem> items)
        {
            var beleg = new Beleg(Mandant, Erfassungsart);
            // Dated today, in the year DateFunctions.ManJahr gives.
            beleg.Initialize(kennzeichen, DateTime.Today, DateFunctions.ManJahr);
            beleg.SetKonto(konto, false);
            foreach (var item in items)
            {
                var pos = new BelegPosition(beleg);
                pos.Initialize(Positionstyp.Artikel);
                pos.SetArtikel(item.Artikelnummer, item.AuspraegungID);
                beleg.Positionen.Add(pos);
                // The quantity is given in base units; RefreshMenge and Calculate then update the
                // line from it.
                pos.MengeBasis = item.Menge;
                pos.RefreshMenge(true, 0);
                pos.Calculate();
            }
            beleg.Renumber();
            beleg.Calculate(false);

            var con = Mandant.MainDevice.GenericConnection;
            // The transaction covers only the save and the notes, so a document and the record of
            // its rows commit or roll back together.
            con.BeginTransaction();
            try
            {
                if (!beleg.Save(false))
                    throw new OfficeLineException("Fehler beim Speichern des Beleges: " + beleg.Errors.GetDescriptionSummary());
                foreach (var item in items)
                    Mandant.MainDevice.Execute("insert into abaBelegSteuerungErstellt (Mandant, QueryName, QuellID, BelID, Erstellt) values (@Mandant, @QueryName, @QuellID, @BelID, @Erstellt)",
                        new { Mandant = Mandant.Id, QueryName, item.QuellID, BelID = beleg.Handle, Erstellt = DateTime.Now });
                con.CommitTransaction();
            }
            catch
            {
                con.RollbackTransaction();
                throw;
            }
            return beleg.Handle;
        }
    }
}
