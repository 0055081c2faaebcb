/*
 * Creates and saves a purchase order of kind EBB with one article line for a needed quantity, and
 * returns that line's handle rather than the document's.
 */
using System;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;
using Sagede.OfficeLine.Wawi.BelegEngine;
using Sagede.OfficeLine.Wawi.Tools;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.BusinessLogic.BedarfsDecker
{
    public static class BedarfsDeckerBestellung
    {
        /// <summary>
        /// A purchase order (EBB) to the article's supplier for the quantity; returns its line's handle.
        /// </summary>
        public static int Create(Mandant man, string artikelnummer, int auspraegungId, decimal mengeBasis, DateTime liefertermin)
        {
            var beleg = new Beleg(man, Erfassungsart.Bestellung);
            // Dated today, in the current calendar year.
            beleg.Initialize("EBB", DateTime.Today, (short)DateTime.Today.Year);
            // The account is the supplier that Lieferanten.Get returns for the article and
            // variant.
            beleg.SetKonto(Lieferanten.Get(man, artikelnummer, auspraegungId), false);
            beleg.Liefertermin = liefertermin;
            var pos = new BelegPosition(beleg);
            pos.Initialize(Positionstyp.Artikel);
            pos.SetArtikel(artikelnummer, auspraegungId);
            beleg.Positionen.Add(pos);
            pos.MengeBasis = mengeBasis;
            pos.RefreshMenge(true, 0);
            // The delivery date is set on both the document and the line.
            pos.Liefertermin = liefertermin;
            pos.Calculate();
            beleg.Renumber();
            beleg.Calculate(false);
            // A failed save throws with the document's error summary, so no handle is returned.
            if (!beleg.Save(false)) throw new OfficeLineException("Bestellung: " + beleg.Errors.GetDescriptionSummary());
            return pos.Handle;
        }
    }
}
