using System;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Wawi.BelegEngine;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.Extensions
{
    public static class BelegExt
    {
        /// <summary>
        /// The delivery date of the line: its own, else the document's, else the document date.
        /// </summary>
        public static DateTime LieferterminLoaded(this BelegPosition pos, Mandant man)
        {
            if (pos.Liefertermin > DateTime.MinValue) return pos.Liefertermin.Date;
            if (pos.Parent.Liefertermin > DateTime.MinValue) return pos.Parent.Liefertermin.Date;
            return pos.Parent.Belegdatum.Date;
        }
    }
}
