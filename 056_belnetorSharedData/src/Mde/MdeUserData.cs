/*
 * Loads all handheld app users at once for lookup by name.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Dapper;

namespace belnetor.Shared.Data
{
    public static class MdeUserData
    {
        /// <summary>
        /// The users of abaMdeUser by UserName.
        /// </summary>
        public static Dictionary<string, MdeUser> Get(IDbConnection db)
        {
            // ToDictionary throws if two rows share a UserName, and also if a UserName is null.
            return db.Query<MdeUser>("SELECT UserName, Description FROM abaMdeUser ORDER BY UserName")
                .ToDictionary(u => u.UserName);
        }
    }
}
