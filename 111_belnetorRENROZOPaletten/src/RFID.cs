using System;
using System.Data;
using System.Numerics;
using Dapper;

namespace belnetor.RENROZO.Paletten
{
    public static class RFID
    {
        /// <summary>
        /// The EPC SSCC-96 of a pallet as hex: header 0x31, filter 0, partition 5 (7-digit GS1
        /// company prefix of abaProduktionKonfiguration), serial reference = pallet id, 24 reserved bits.
        /// </summary>
        public static string GenerateSSCC96(IDbConnection conn, IDbTransaction trans, short manId, int palId)
        {
            var prefix = conn.QueryFirstOrDefault<string>("select GS1Basisnummer from abaProduktionKonfiguration where Mandant = @manId", new { manId }, trans);
            if (string.IsNullOrWhiteSpace(prefix) || prefix.Length != 7)
                throw new InvalidOperationException("GS1Basisnummer (7 Stellen) fehlt in abaProduktionKonfiguration");
            BigInteger epc = 0x31;
            epc = (epc << 3) | 0;
            epc = (epc << 3) | 5;
            epc = (epc << 24) | BigInteger.Parse(prefix);
            epc = (epc << 34) | palId;
            epc <<= 24;
            return epc.ToString("X24");
        }
    }
}
