using System.Collections.Generic;

namespace belnetor.RENROZO.Paletten
{
    public class PalettePositionen : List<PalettePosItem>
    {
        /// <summary>
        /// All positions as one list.
        /// </summary>
        public List<PalettePosItem> ToFlatList()
        {
            return new List<PalettePosItem>(this);
        }
    }
}
