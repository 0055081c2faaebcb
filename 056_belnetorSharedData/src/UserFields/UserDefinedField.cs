using System;

namespace belnetor.Shared.Data
{
    /// <summary>
    /// One user-defined column (USER_*) of a record: its name and value.
    /// </summary>
    public class UserDefinedField
    {
        public string Name { get; set; }
        public object Value { get; set; }

        /// <summary>
        /// The value converted to T; null when the value is empty. Numbers count as booleans
        /// (the ERP stores true as -1).
        /// </summary>
        public T? GetValue<T>() where T : struct
        {
            if (Value == null || Value is DBNull) return null;
            if (typeof(T) == typeof(bool) && !(Value is bool))
                return (T)(object)(Convert.ToDecimal(Value) != 0);
            return (T)Convert.ChangeType(Value, typeof(T));
        }

        public string GetString()
        {
            return Value == null || Value is DBNull ? null : Convert.ToString(Value);
        }
    }
}
