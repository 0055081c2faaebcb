using System;
using System.Data.SqlClient;
using System.Data;
using System.Text;

namespace belnetor.MDE.BelegeTools
{
    public class SqlHelper
    {
        /// <summary>
        /// Create SQL Integer parameter given the parameter name and value
        /// </summary>
        /// <param name="ParamName">Name of the SQL parameter</param>
        /// <param name="value">Value of the parameter</param>
        /// <returns>a SQL parameter</returns>
        public static SqlParameter intprm(string ParamName, int value)
        {
            return prm(ParamName, SqlDbType.Int, value);
        }

        /// <summary>
        /// Create SQL Integer parameter given the parameter name and value
        /// </summary>
        /// <param name="ParamName">name of the parameter</param>
        /// <param name="value">value of the parameter</param>
        /// <returns>a SQL parameter</returns>
        public static SqlParameter shtprm(string ParamName, short value)
        {
            return prm(ParamName, SqlDbType.SmallInt, value);
        }

        /// <summary>
        /// Create SQL string parameter given the parameter name and value
        /// </summary>
        /// <param name="ParamName">Name of the SQL parameter</param>
        /// <param name="value">Value of the parameter</param>
        /// <returns>SQL parameter</returns>
        public static SqlParameter strprm(string ParamName, string value)
        {
            // Null becomes DBNull, because a parameter whose Value is null is sent without a
            // value.
            if (value == null)
            {
                return prm(ParamName, SqlDbType.VarChar, DBNull.Value);
            }
            else
                return prm(ParamName, SqlDbType.VarChar, value);
        }

        /// <summary>
        /// Create SQL DateTime parameter given the parameter name and value
        /// </summary>
        /// <param name="ParamName">Name of the SQL parameter</param>
        /// <param name="value">Value of the parameter</param>
        /// <returns>SQL parameter</returns>
        public static SqlParameter dtprm(string ParamName, DateTime value)
        {
            // DateTime.MinValue means no date and is sent as DBNull, because it lies outside the
            // SQL datetime range.
            if (value == DateTime.MinValue)
            {
                return prm(ParamName, SqlDbType.DateTime, DBNull.Value);
            }
            else
                return prm(ParamName, SqlDbType.DateTime, value);
        }

        /// <summary>
        /// Create SQL GUID parameter given the parameter name and value
        /// </summary>
        /// <param name="ParamName">Name of the SQL Paraneter</param>
        /// <param name="value">Value of the parameter</param>
        /// <returns>SQL parameter</returns>
        public static SqlParameter guidprm(string ParamName, Guid value)
        {
            return prm(ParamName, SqlDbType.UniqueIdentifier, value);
        }

        /// <summary>
        /// Create SQL Money parameter given the parameter name and value
        /// </summary>
        /// <param name="ParamName">Name of the SQL parameter</param>
        /// <param name="value">Value of the parameter</param>
        /// <returns>SQL parameter</returns>
        public static SqlParameter dcmprm(string ParamName, decimal value)
        {
            // Maps to Money, which holds four decimal places.
            return prm(ParamName, SqlDbType.Money, value);
        }

        /// <summary>
        /// Create SQL parameter given the parameter name and value
        /// </summary>
        /// <param name="ParamName">Name of the SQL parameter</param>
        /// <param name="value">Value of the parameter</param>
        /// <returns>SQL parameter</returns>
        public static SqlParameter prm(string ParamName, SqlDbType type, object value)
        {
            SqlParameter p = new SqlParameter(ParamName, type);
            p.Value = value;
            return p;
        }

        /// <summary>
        /// Create SQL parameter given the parameter name and value
        /// </summary>
        /// <param name="ParamName">Name of the SQL parameter</param>
        /// <param name="value">Value of the parameter</param>
        /// <returns>SQL parameter</returns>
        public static SqlParameter prm(string ParamName, SqlDbType type, int size, object value)
        {
            SqlParameter p = new SqlParameter(ParamName, type, size);
            p.Value = value;
            return p;
        }

        /// <summary>
        /// Create SQL parameter given the parameter name and value
        /// </summary>
        /// <param name="ParamName">Name of the SQL parameter</param>
        /// <param name="value">Value of the parameter</param>
        /// <returns>SQL parameter</returns>
        public static SqlParameter prm(string ParamName, string SourceName, System.Type type)
        {
            SqlParameter p = new SqlParameter();
            p.ParameterName = ParamName;
            p.SourceColumn = SourceName;
            // The match is on the type name only. Any name not listed leaves the type at its
            // default.
            switch (type.Name)
            {
                case "String":
                    p.SqlDbType = SqlDbType.VarChar;
                    break;
                case "Int32":
                    p.SqlDbType = SqlDbType.Int;
                    break;
                case "Short":
                case "Int16":
                    p.SqlDbType = SqlDbType.SmallInt;
                    break;
                case "DateTime":
                    p.SqlDbType = SqlDbType.DateTime;
                    break;
                case "Decimal":
                    p.SqlDbType = SqlDbType.Decimal;
                    break;
                case "Boolean":
                    p.SqlDbType = SqlDbType.Bit;
                    break;
                // A byte[] has the name "Byte[]", so this case matches only types named exactly
                // "Array".
                case "Array":
                    p.SqlDbType = SqlDbType.Binary;
                    break;
                case "Guid":
                    p.SqlDbType = SqlDbType.UniqueIdentifier;
                    break;
            }
            return p;
        }

        /// <summary>
        /// Create SQL parameter given the parameter name and value
        /// </summary>
        /// <param name="ParamName">Name of the SQL parameter</param>
        /// <param name="value">Value of the parameter</param>
        /// <returns>SQL parameter</returns>
        public static SqlParameter prm(string ParamName, string SourceName)
        {
            SqlParameter p = new SqlParameter();
            p.ParameterName = ParamName;
            p.SourceColumn = SourceName;
            return p;
        }

        /// <summary>
        /// Appends a Column name to a StringBuilder object
        /// </summary>
        /// <param name="builder">StringBuilder object</param>
        /// <param name="Name">Column Name</param>
        public static void AppendColumn(StringBuilder builder, string Name)
        {
            builder.Append("[");
            builder.Append(Name);
            builder.Append("]");
        }

        /// <summary>
        /// Appends a Column name prefixed by a comma ((,)) to a StringBuilder object
        /// </summary>
        /// <param name="builder">StringBuilder object</param>
        /// <param name="Name">Column Name</param>
        public static void AppendNextColumn(StringBuilder builder, string Name)
        {
            builder.Append(",[");
            builder.Append(Name);
            builder.Append("]");
        }

        /// <summary>
        /// Appends a Column name prefixed by a comma ((,)) to a StringBuilder object
        /// </summary>
        /// <param name="builder">StringBuilder object</param>
        /// <param name="Name">Column Name</param>
        public static void AppendNext(StringBuilder builder, string Name)
        {
            builder.Append(",");
            builder.Append(Name);
        }

        /// <summary>
        /// Appends a ((@)) sign prefixed parameter name to SQL statement
        /// </summary>
        /// <param name="builder">SQL statement</param>
        /// <param name="Name">Parameter name</param>
        public static void AppendParam(StringBuilder builder, string Name)
        {
            builder.Append("@");
            builder.Append(Name);
        }

        /// <summary>
        /// Appends a Column name followed by a equal sign ((=)) and a ((@)) sign prefixed parameter name to SQL statement
        /// </summary>
        /// <param name="builder">SQL statement as string builder</param>
        /// <param name="Name">Column/parameter name</param>
        public static void AppendColumnParam(StringBuilder builder, string Name)
        {
            builder.Append("[");
            builder.Append(Name);
            builder.Append("]=@");
            builder.Append(Name);
        }
    }
}
