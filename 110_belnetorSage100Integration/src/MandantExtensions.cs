using Dapper;
using Sagede.OfficeLine.Engine;
using belnetor.Sage100.Integration.Data;

namespace belnetor.Sage100.Integration
{
    public static class MandantExtensions
    {
        /// <summary>
        /// The staff number of a user of the company (abaMitarbeiterBenutzer); "" when the user
        /// has none. Null asks for the signed-in user.
        /// </summary>
        public static string GetMitarbeiternummer(this Mandant man, string benutzer)
        {
            const string sql = "select Mitarbeiternummer from abaMitarbeiterBenutzer where Mandant = @Mandant and Benutzer = @Benutzer";
            return man.MainDevice.QueryFirstOrDefault<string>(sql, new { Mandant = man.Id, Benutzer = benutzer ?? man.Benutzer.Name }) ?? "";
        }
    }
}
