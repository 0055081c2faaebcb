/*
 * Appends diagnostic text to a log file in a LOG folder next to the executing assembly, creating
 * the folder and the file when missing. The file name comes from the resources and, while a
 * non-zero id is stored, is prefixed with that id and a dash. SetLogID must therefore run before
 * Save or AddLine for entries to land in the numbered file. DeleteLog removes the file for the
 * current id and then resets the id to 0. Write errors are rethrown to the caller.
 */
using System;
using System.IO;
using System.Reflection;
using belnetor.MDE.SqlCeTools.Properties;

namespace belnetor.MDE.SqlCeTools
{
    public static class Log
    {
        /// <summary>
        /// 0 means no prefix; the value is shared by every caller in the process.
        /// </summary>
        private static int _logID = 0;

        public static void Save(string message)
        {
            try
            {
                string assemblyName, fileVersion;
                AssemblyName a = Assembly.GetExecutingAssembly().GetName();
                assemblyName = a.Name;
                fileVersion = a.Version.Major.ToString() + "." + a.Version.Minor.ToString() + "." + a.Version.Build.ToString()
                                    + "." + a.Version.Revision.ToString();

                string cabecer = DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss") + "\n " + assemblyName + " Version " + fileVersion;

                writeLine(Environment.NewLine + cabecer + Environment.NewLine);
                writeLine(message + "\r\n\r\n");
            }
            catch (Exception ex)
            {
                // Because of the rethrow, a logging failure escapes the catch blocks in DbManager
                // that call Save.
                throw ex;
            }
        }

        public static void AddLine(string message)
        {
            try
            {
                writeLine(message);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        public static void SetLogID(int logId)
        {
            _logID = logId;
        }

        public static void DeleteLog()
        {
            string fileName = Resources.FileNameErrorLog;

            Assembly a = Assembly.GetExecutingAssembly();
            string cdir = a.Location;
            string path = Path.Combine(Path.GetDirectoryName(cdir), "LOG");
            string file = "";

            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }

            // Uses the same naming rule as writeLine, so id 7 targets '7-' plus the resource name;
            // the id is reset even when no file existed.
            if (_logID != 0)
                fileName = _logID.ToString() + "-" + fileName;

            file = Path.Combine(path, fileName);

            if (File.Exists(file))
                File.Delete(file);

            _logID = 0;
        }

        #region Private Functions

        /// <summary>
        /// Rebuilds the path on every call, so an id change takes effect at the next write; the
        /// text is written as given, with no line break added.
        /// </summary>
        private static void writeLine(string message)
        {
            string fileName = Resources.FileNameErrorLog;

            Assembly a = Assembly.GetExecutingAssembly();
            string cdir = a.Location;
            string path = Path.Combine(Path.GetDirectoryName(cdir), "LOG");
            string file = "";

            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }

            if (_logID != 0)
                fileName = _logID.ToString() + "-" + fileName;

            file = Path.Combine(path, fileName);

            if (File.Exists(file))
            {
                using (StreamWriter sw = File.AppendText(file))
                {
                    sw.Write(message);
                    sw.Close();
                }
            }
            else
            {
                using (StreamWriter sw = File.CreateText(file))
                {
                    sw.Write(message);
                    sw.Close();
                }
            }
        }

        #endregion
    }
}
