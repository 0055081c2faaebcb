using System.Collections.Generic;
using System.Data;
using System.Linq;
using Dapper;

namespace belnetor.Shared.Data
{
    public static class MdeBelegartData
    {
        /// <summary>
        /// The active document types (Aktiv = -1, as the handheld app selects them) by Kennzeichen.
        /// </summary>
        public static Dictionary<string, MdeBelegart> Get(IDbConnection db)
        {
            return db.Query<MdeBelegart>("SELECT Kennzeichen, Bezeichnung, Beschreibung FROM abaMDEBelegarten WHERE Aktiv = -1 ORDER BY Kennzeichen")
                .ToDictionary(b => b.Kennzeichen);
        }
    }
}
