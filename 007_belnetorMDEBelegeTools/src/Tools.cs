/*
 * Appends text to log files kept in folders next to the running assembly. LogSave writes to
 * LOG\log.log and SqlSave to DML\<machineid>.sql, creating the folder and file as needed. Both
 * swallow every exception, so a failed write is silent and never reaches the caller.
 */
using System;
using System.IO;
using System.Reflection;

namespace belnetor.MDE.BelegeTools
{
    public class Tools
    {
        public static void LogSave(string message)
        {
            try
            {
                string fqn, version;
                System.Reflection.AssemblyName assemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName();

                fqn = assemblyName.Name;
                // Joins the four version parts, for example 1.2.0.0. This line and the creation
                // time head a new log file only.
                version = assemblyName.Version.Major.ToString() + "." + assemblyName.Version.Minor.ToString() + "." + assemblyName.Version.Build.ToString() + "." + assemblyName.Version.Revision.ToString();

                Assembly asmbly = Assembly.GetExecutingAssembly();
                String path = asmbly.Location;

                string LogFilePath = Path.Combine(Path.GetDirectoryName(path), "LOG");
                string LogStr = "";

                if (!Directory.Exists(LogFilePath))
                {
                    //The directory does not exist, create it
                    Directory.CreateDirectory(LogFilePath);

                }
                LogStr =  LogFilePath + "\\log.log" ;
                
                // An existing log gets the message alone, with no timestamp; the header is written
                // once, when the file is first created.
                if (File.Exists(LogStr))
                {
                    using (StreamWriter w = File.AppendText(LogStr))
                    {                      
                        w.WriteLine(message);
                        w.Close();
                    }
                }
                else
                {
                    using (StreamWriter w = File.CreateText(LogStr))
                    {
                        w.WriteLine(DateTime.Now.ToString("F"));
                        w.WriteLine(fqn + " Version " + version);
                        w.WriteLine(message);

                        w.Close();
                    }
                }

            }
            catch
            {
            }            
        }

        public static void SqlSave(string machineid, string sql)
        {
            try
            {
                Assembly asmbly = Assembly.GetExecutingAssembly();
                String path = asmbly.Location;

                string LogFilePath = Path.Combine(Path.GetDirectoryName(path), "DML");
                string LogStr = "";

                if (!Directory.Exists(LogFilePath))
                {
                    //The directory does not exist, create it
                    Directory.CreateDirectory(LogFilePath);
                }
                // Example: machineid M1 gives DML\M1.sql.
                LogStr = LogFilePath + "\\" + machineid + ".sql";

                // Both paths are resolved to full form and compared with a trailing separator. A
                // machineid such as ..\x that resolves outside the DML folder returns without
                // writing, and a sibling folder named DML2 does not pass the prefix test.
                string dmlRoot = Path.GetFullPath(LogFilePath).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
                LogStr = Path.GetFullPath(LogStr);
                if (!LogStr.StartsWith(dmlRoot, StringComparison.OrdinalIgnoreCase))
                {
                    return;
                }

                if (File.Exists(LogStr))
                {
                    using (StreamWriter w = File.AppendText(LogStr))
                    {
                        // Each entry is preceded by a timestamp line starting with --, a SQL
                        // comment, so the file stays a runnable script of the logged statements.
                        w.WriteLine("--" + DateTime.Now.ToString("F"));
                        w.WriteLine(sql);
                        w.Close();
                    }
                }
                else
                {
                    using (StreamWriter w = File.CreateText(LogStr))
                    {
                        w.WriteLine("--" + DateTime.Now.ToString("F"));
                        w.WriteLine(sql);
                        w.Close();
                    }
                }

            }
            catch
            {
            }
        }
    }
}
