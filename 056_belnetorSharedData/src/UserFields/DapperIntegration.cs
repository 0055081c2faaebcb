/*
 * Maps rows of a non-generic Dapper query onto new instances of T by reflection.
 * QueryWithUserFields collects the writable, non-indexed properties of T once, case-insensitively
 * by name, and hands each row to Map as Dapper's column-name dictionary. Map routes USER_ columns
 * into the user-defined field list and converts every other value to the matching property's type.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using Dapper;

namespace belnetor.Shared.Data
{
    public static class DapperIntegration
    {
        /// <summary>
        /// Dapper query whose rows fill the properties of T by column name; USER_* columns go into
        /// the UserDefinedFields of an IUserDefinedFieldsItem.
        /// </summary>
        public static IEnumerable<T> QueryWithUserFields<T>(IDbConnection conn, string sql, object param, IDbTransaction trans, bool buffered) where T : new()
        {
            var props = typeof(T).GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.CanWrite && p.GetIndexParameters().Length == 0)
                .ToDictionary(p => p.Name, StringComparer.OrdinalIgnoreCase);
            // Dapper's dynamic rows implement IDictionary<string, object>, which the cast relies
            // on; when unbuffered, rows are mapped lazily as the caller enumerates.
            var rows = ((IEnumerable<object>)conn.Query(sql, param, trans, buffered)).Cast<IDictionary<string, object>>().Select(r => Map<T>(r, props));
            return buffered ? rows.ToList() : rows;
        }

        static T Map<T>(IDictionary<string, object> row, Dictionary<string, PropertyInfo> props) where T : new()
        {
            var item = new T();
            var udfItem = item as IUserDefinedFieldsItem;
            // An existing UserDefinedFields list is kept, so USER_ columns are appended to
            // whatever a constructor created.
            if (udfItem != null && udfItem.UserDefinedFields == null) udfItem.UserDefinedFields = new UserDefinedFields();
            foreach (var col in row)
            {
                var value = col.Value is DBNull ? null : col.Value;
                if (udfItem != null && col.Key.StartsWith("USER_", StringComparison.OrdinalIgnoreCase))
                {
                    udfItem.UserDefinedFields.Add(new UserDefinedField { Name = col.Key, Value = value });
                    continue;
                }
                PropertyInfo prop;
                if (!props.TryGetValue(col.Key, out prop)) continue;
                var type = Nullable.GetUnderlyingType(prop.PropertyType) ?? prop.PropertyType;
                if (value == null)
                {
                    // A DB null leaves a non-nullable value property at its default instead of
                    // failing in SetValue.
                    if (!type.IsValueType || Nullable.GetUnderlyingType(prop.PropertyType) != null) prop.SetValue(item, null);
                    continue;
                }
                // Example: a numeric -1 or 1 for a bool property becomes true, and 0 becomes
                // false.
                if (type == typeof(bool) && !(value is bool)) value = Convert.ToDecimal(value) != 0;
                else if (type.IsEnum) value = Enum.ToObject(type, value);
                else if (!type.IsInstanceOfType(value)) value = Convert.ChangeType(value, type);
                prop.SetValue(item, value);
            }
            return item;
        }
    }
}
