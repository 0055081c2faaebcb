using System;
using belnetor.Sage100.Wawi.Verfuegbarkeit.DataAccess;
using belnetor.Sage100.Wawi.Verfuegbarkeit.Entities;
using belnetor.Sage100.Wawi.Verfuegbarkeit.Extensions;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Wawi.BelegEngine;
using static belnetor.Sage100.Wawi.Verfuegbarkeit.Enums;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.BusinessLogic.BedarfsDecker
{
    /// <summary>
    /// Demand coverers of sales lines: the request is kept with the line (ParameterBag); made at
    /// once, the coverer (purchase order, MRP batch line or production order) and its reference to
    /// the line are written in the caller's transaction.
    /// </summary>
    public static class BedarfsdeckerManager
    {
        public const string KeyRequest = "BedarfsDeckerRequest";

        public static bool HatBedarfsDeckerRequest(BelegPosition pos)
        {
            return pos.ParameterBag.ObjectValues[KeyRequest] is BedarfsDeckerRequest;
        }

        public static BedarfsDeckerRequest CreateBedarfsdecker(Mandant man, BelegPosition pos, BedarfsdeckerModus mode, bool sofort)
        {
            var request = new BedarfsDeckerRequest { Mode = mode };
            pos.ParameterBag.ObjectValues[KeyRequest] = request;
            if (sofort) Execute(man, pos, request);
            return request;
        }

        /// <summary>
        /// The coverer made for the line; null when none is made yet.
        /// </summary>
        public static BedarfsDeckerRefItem GetBedarfsDecker(BelegPosition pos)
        {
            return (pos.ParameterBag.ObjectValues[KeyRequest] as BedarfsDeckerRequest)?.RefItem;
        }

        /// <summary>
        /// Makes the coverer for the line's base quantity and delivery date. A line not saved yet
        /// gets its handle here (the document keeps it when saved).
        /// </summary>
        public static void Execute(Mandant man, BelegPosition pos, BedarfsDeckerRequest request)
        {
            if (pos.Handle == 0)
                pos.Handle = man.GetTan(pos.Erfassungsart == OLAbfITool90.AbfErfassungsart.olEinkauf ? "KHKEKBelegePositionen" : "KHKVKBelegePositionen");
            var termin = pos.LieferterminLoaded(man);
            var item = new BedarfsDeckerRefItem { Uuid = Guid.NewGuid().ToString(), BelPosID = pos.Handle, Liefertermin = termin, MengeBasis = pos.MengeBasis, DeckerTermin = termin };
            item.SetMode(man, request.Mode);
            switch (request.Mode)
            {
                case BedarfsdeckerModus.Bestellung:
                    item.BelPosIdEinkauf = BedarfsDeckerBestellung.Create(man, pos.Artikelnummer, pos.AuspraegungId, pos.MengeBasis, termin);
                    break;
                case BedarfsdeckerModus.DispoStapelEinkauf:
                    item.DispoStapelPosId = BedarfsDeckerDispoStapel.Create(man, pos.Artikelnummer, pos.AuspraegungId, pos.MengeBasis, termin);
                    break;
                case BedarfsdeckerModus.Fertigungsauftrag:
                    item.FaBelId = BedarfsDeckerFertigungsauftrag.Create(man, pos.Artikelnummer, pos.AuspraegungId, pos.MengeBasis);
                    break;
                case BedarfsdeckerModus.DispoStapelProduktion:
                    item.DispoStapelPosId = BedarfsDeckerFaStapel.Create(man, pos.Artikelnummer, pos.AuspraegungId, pos.MengeBasis, termin);
                    break;
                default:
                    throw new NotSupportedException(request.Mode.ToString());
            }
            BedarfsDeckerRefData.Insert(man, item);
            request.RefItem = item;
        }
    }
}
