/*
 * Rows are addressed by Tree, Token and Property. Reads return lists sorted by those columns, and
 * Save writes one item with a single IF EXISTS batch that either updates or inserts.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Dapper;

namespace belnetor.Shared.Configuration
{
    /// <summary>
    /// Reads and writes configuration items in the table abaConfig.
    /// </summary>
    public class ConfigDataDb
    {
        public List<ConfigItem> Get(IDbConnection cnn)
        {
            return cnn.Query<ConfigItem>("SELECT Tree, Token, Property, Value FROM abaConfig ORDER BY Tree, Token, Property").ToList();
        }

        /// <summary>
        /// The items of tree and token; an empty property gives all of their properties.
        /// </summary>
        public List<ConfigItem> Get(IDbConnection cnn, string tree, string token, string property)
        {
            var sql = "SELECT Tree, Token, Property, Value FROM abaConfig WHERE Tree = @tree AND Token = @token";
            // A null or empty property drops the Property filter, so tree A, token B and property
            // "" return every property of A/B.
            if (!string.IsNullOrEmpty(property)) sql += " AND Property = @property";
            return cnn.Query<ConfigItem>(sql + " ORDER BY Property", new { tree, token, property }).ToList();
        }

        public void Save(IDbConnection cnn, ConfigItem item)
        {
            if (item == null || string.IsNullOrEmpty(item.Tree) || string.IsNullOrEmpty(item.Token))
                throw new ArgumentException("A configuration item needs tree and token.");
            // A null Property is stored as an empty string, so it matches the same row on later
            // saves and the = comparison never meets NULL.
            var p = new { item.Tree, item.Token, Property = item.Property ?? "", item.Value };
            cnn.Execute("IF EXISTS (SELECT 1 FROM abaConfig WHERE Tree = @Tree AND Token = @Token AND Property = @Property) " +
                        "BEGIN UPDATE abaConfig SET Value = @Value WHERE Tree = @Tree AND Token = @Token AND Property = @Property END " +
                        "ELSE BEGIN INSERT INTO abaConfig (Tree, Token, Property, Value) VALUES (@Tree, @Token, @Property, @Value) END", p);
        }
    }
}
