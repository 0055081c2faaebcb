using System;
using System.Linq;
using belnetor.Sage100.Integration;
using belnetor.Sage100.Integration.Data;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit
{
    /// <summary>
    /// Moves the delivery date of sales lines the stock does not cover today (abaVerfuegbarkeit) to
    /// the latest date of their demand coverers when that is later (LieferterminNeu).
    /// </summary>
    public class VerfuegbarkeitLieferterminVerschiebungManager : PrepareExecuteProcessBase
    {
        public VerfuegbarkeitLieferterminVerschiebungManager(Mandant man) : base(man)
        {
        }

        public override void Prepare()
        {
        }

        public override void Execute()
        {
            var lines = Mandant.MainDevice.Query<VerfuegbarkeitItem>("select * from abaVerfuegbarkeit where Mandant = @Mandant and MengeHeute < MengeBasis", new { Mandant = Mandant.Id }).ToList();
            foreach (var line in lines)
            {
                var termin = Mandant.MainDevice.QueryFirstOrDefault<DateTime?>("select max(DeckerTermin) from abaBedarfsDeckerRef where Mandant = @Mandant and BelPosID = @BelPosID", new { Mandant = Mandant.Id, line.BelPosID });
                if (termin.HasValue && (!line.Liefertermin.HasValue || termin.Value > line.Liefertermin.Value))
                    Mandant.MainDevice.Execute("update abaVerfuegbarkeit set LieferterminNeu = @termin where Mandant = @Mandant and BelPosID = @BelPosID", new { termin, Mandant = Mandant.Id, line.BelPosID });
            }
        }
    }
}
