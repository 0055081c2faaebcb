using System;
using System.Data;
using belnetor.Shared.Data;

namespace belnetor.RENROZO.Chargen
{
    public static class FreigabeFunctions
    {
        public const short Frei = 0;
        public const short Gesperrt = 1;

        /// <summary>
        /// A batch past its best-before date is blocked, any other is released.
        /// </summary>
        public static void InitFreigabeStatus(IDbConnection conn, IDbTransaction trans, short manId, ArtikelItem artikel, ChargeItem charge)
        {
            charge.FreigabeStatus = charge.Verfallsdatum.HasValue && charge.Verfallsdatum.Value.Date < DateTime.Today ? Gesperrt : Frei;
        }
    }
}
