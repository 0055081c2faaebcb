using System;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.IO;
using System.Text.RegularExpressions;

namespace belnetor.MDE.BelegeTools
{
    /// <summary>
    /// Provides ScriptHelper method, to execute set of scripts, or just obtain the script from file.
    /// </summary>
    public sealed class ScriptHelper
    {
        /// <summary>
        /// Matches any non-whitespace, to tell empty batches apart from real ones.
        /// </summary>
        public static Regex _NonWhiteRegex = new Regex(@"\S+", RegexOptions.Multiline | RegexOptions.ExplicitCapture | RegexOptions.Compiled);
        /// <summary>
        /// A GO line must stand alone, apart from surrounding whitespace, in any case. The
        /// Multiline option anchors it to line bounds.
        /// </summary>
        public static Regex _GoRegex = new Regex(@"^\s*(g|G)(o|O)\s*$", RegexOptions.Multiline | RegexOptions.ExplicitCapture | RegexOptions.Compiled);

        /// <summary>
        /// Execute a script
        /// </summary>
        /// <param name="connection">SQL connection object</param>
        /// <param name="t">Transaction object</param>
        /// <param name="script">The script to execute</param>
        public static void ExecuteScript(SqlConnection connection, SqlTransaction t, string script)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = connection;

            // split by GO lines
            String[] commands = _GoRegex.Split(script);

            foreach (string s in commands)
            {
                // Are there any character data to execute ? !!! at least one NonWhite (not a white space (=~Trim() != empty string)) character in the command script text
                if (!_NonWhiteRegex.IsMatch(s))
                {
                    // skip empty lines
                    continue;
                }

                // Using the specific transaction object
                cmd.Transaction = t;

                // the command script
                cmd.CommandText = s;

                // execute
                cmd.ExecuteNonQuery();
            }

        }

        /// <summary>
        /// Gets the script from a file.
        /// </summary>
        /// <param name="path">Path to the file.</param>
        public static string GetScript(string path)
        {
            if (path == null) throw new ArgumentNullException("path");

            // Reads the file as UTF-8. A byte order mark at the start is also honoured.
            using (StreamReader StreamRScriptFile = new StreamReader(path, Encoding.UTF8))
            {
                return StreamRScriptFile.ReadToEnd();
            }
        }
    }
}
