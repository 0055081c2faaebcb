/*
 * Writes text to a log file in a LOG folder under the directory returned by
 * Konfigurator.GetCurrentDirectory(). The file name comes from the resources and gets an id prefix
 * when SetLogID stored a nonzero id. Save writes a header with timestamp, program name and version
 * before the message, while AddLine writes only the message, and both swallow any exception.
 * DeleteLog removes the file for the current id and resets the id, so later writes go to the
 * unprefixed file.
 */
using System;
using System.IO;
using System.Reflection;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Klasse zum Schreiben von Logeinträgen
    /// </summary>
    public static class Log
    {
        public static string Method = string.Empty;
        public static string Line = string.Empty;
        private static int _logID = 0;
        /// <summary>
        /// Schreibt in eine LOG-Datei den übergebenen Text
        /// </summary>
        /// <param name="message">Text welcher hinzugefügt werden soll</param>
        public static void Save(string message)
        {
            // Speichern der Programm-Version 
            try
            {
                string programmName, programmVersion;
                System.Reflection.AssemblyName assemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName();
                programmName = assemblyName.Name;
                // The version is built as Major.Minor.Build.Revision, for example 1.2.3.4.
                programmVersion = assemblyName.Version.Major.ToString() +
                    "." + assemblyName.Version.Minor.ToString() +
                    "." + assemblyName.Version.Build.ToString() +
                    "." + assemblyName.Version.Revision.ToString();
                // Logeintrag erstellen
                string logTest = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + "\n" + programmName + " Version " + programmVersion;
                // The header holds the timestamp with milliseconds and, after the embedded
                // newline, the program name and version.
                writeLine(logTest);

                // The extra CRLF leaves a blank line that separates this entry from the next one.
                writeLine(message + "\r\n");
            }
            catch (Exception)
            { }

        }
        /// <summary>
        /// Schreibt in die Log eine neue Zeile
        /// </summary>
        /// <param name="message">Text Welcher auf eine neue Zeile</param>
        public static void AddLine(string message)
        {
            // Failures while writing are swallowed, so logging never interrupts the caller.
            try
            {
                writeLine(message);
            }
            catch (Exception)
            { }
        }

        public static void SetLogID(int logId)
        {
            _logID = logId;
        }

        public static void DeleteLog()
        {
            // Builds the same path as writeLine, so it deletes exactly the file that writes go to
            // under the current log id.
            string strFileNameErrorLog = Properties.Resources.FileNameErrorLog;
            string dir = Konfigurator.GetCurrentDirectory();
            string logDir = Path.Combine(dir, "LOG");
            string strfilePfad = "";

            if (!Directory.Exists(logDir))
            {
                Directory.CreateDirectory(logDir);
            }
            if(_logID != 0)
            {
                strFileNameErrorLog = _logID.ToString() + "-" + strFileNameErrorLog;
            }
            strfilePfad = Path.Combine(logDir, strFileNameErrorLog);
            if (File.Exists(strfilePfad))
            {
                File.Delete(strfilePfad);
            }
            // The id is reset even when no file existed, so later writes use the name without a
            // prefix. Unlike in Save and AddLine, exceptions here reach the caller.
            _logID = 0;

        }

        /// <summary>
        /// Schreibt einen neuen Text als neue Zeile in die Log-Datei
        /// </summary>
        /// <param name="message">Text welcher eingetragen werden soll</param>
        private static void writeLine(string message)
        {
            string strFileNameErrorLog = Properties.Resources.FileNameErrorLog;
            string dir = Konfigurator.GetCurrentDirectory();
            string logDir = Path.Combine(dir, "LOG");
            string strfilePfad = "";

            if (!Directory.Exists(logDir))
            {
                Directory.CreateDirectory(logDir);
            }
            if (_logID != 0)
            {
                // With log id 12 the file name becomes 12- followed by the resource name, and id 0
                // keeps the plain name.
                strFileNameErrorLog = _logID.ToString() + "-" + strFileNameErrorLog;
            }
            strfilePfad = Path.Combine(logDir, strFileNameErrorLog);
            // An existing file is appended to and a missing one is created; the writer is opened
            // and closed again for every line.
            if (File.Exists(strfilePfad))
            {
                using (StreamWriter w = File.AppendText(strfilePfad))
                {
                    w.WriteLine(message);
                    w.Close();
                }
            }
            else
            {
                using (StreamWriter w = File.CreateText(strfilePfad))
                {
                    w.WriteLine(message);
                    w.Close();
                }
            }
        }
    }
}
