using System.Data;

namespace belnetor.RENROZO.Paletten
{
    public static class PaletteLadungstraegerData
    {
        /// <summary>
        /// Loads the pallet's current load carrier into it (none when it has none).
        /// </summary>
        public static void SetLadungstraeger(IDbConnection conn, IDbTransaction trans, short manId, PaletteItem pal)
        {
            if (pal.LadungstraegerID.HasValue)
                pal.SetLadungstraeger(LadungstraegerData.Get(conn, trans, manId, pal.LadungstraegerID.Value));
        }
    }
}
