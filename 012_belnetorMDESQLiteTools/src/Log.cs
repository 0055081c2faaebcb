/*
 * Writes plain-text log entries to a file in a "LOG" folder next to the executing assembly,
 * creating the folder when needed. Save adds a header with the time, assembly name and version,
 * while AddLine writes the text as given. A non-zero ID set by SetLogID prefixes the file name, so
 * with ID 42 the file becomes "42-" followed by the resource file name. DeleteLog removes the
 * current file and clears that ID.
 */
using System;
using System.Linq;
using System.Reflection;
using System.IO;
using MDA = belnetor.MDE.SQLiteTools.Properties;

namespace belnetor.MDE.SQLiteTools
{
  public static class Log
  {
    private static int _logID = 0;

    public static void Save(string message)
    {
      try
      {
        string assemblyName;
        string version;
        AssemblyName runningAssemblyName = Assembly.GetExecutingAssembly().GetName();
        assemblyName = runningAssemblyName.Name;
        version = runningAssemblyName.Version.Major.ToString() + "." + runningAssemblyName.Version.Minor.ToString() + "." + runningAssemblyName.Version.Build.ToString() + "." + runningAssemblyName.Version.Revision.ToString();

        string logHeader = DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss")
                           + "\n " + assemblyName + " Version " + version;

        // The header and the message are written in two separate appends to the same file.
        writeLine(Environment.NewLine + logHeader + Environment.NewLine);
        writeLine(string.Concat(new String[]{
                                            message, "\r\n",
                                            "\r\n"}) );
      }
      catch (Exception ex)
      {
        throw ex;
      }
      finally
      {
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
      finally
      {
      }
    }

    /// <summary>
    /// Must be called before writing for entries to go to the ID-prefixed file; 0 means no prefix.
    /// </summary>
    public static void SetLogID(int logId)
    {
      _logID = logId;
    }

    public static void DeleteLog()
    {
      string fileName = MDA.Resources.FileNameErrorLog;
      Assembly A;
      string filePath;
      string path;
      string fullPath = "";

      A = Assembly.GetExecutingAssembly();
      filePath = A.Location;
      path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filePath), "LOG");
      if (!System.IO.Directory.Exists(path))
      {
        System.IO.Directory.CreateDirectory(path);
      }
      if (_logID != 0)
        fileName = _logID.ToString() + "-" + fileName;

      fullPath = System.IO.Path.Combine(path, fileName);
      if (File.Exists(fullPath))
        File.Delete(fullPath);

      // Resetting the ID makes later writes go to the unprefixed file, not the one just deleted.
      _logID = 0;
    }

    private static void writeLine(string message)
    {
      string fileName = MDA.Resources.FileNameErrorLog;
      Assembly A;
      string filePath;
      string path;
      string fullPath = "";

      A = Assembly.GetExecutingAssembly();
      filePath = A.Location;
      path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filePath), "LOG");
      if (!System.IO.Directory.Exists(path))
      {
        System.IO.Directory.CreateDirectory(path);
      }
      if (_logID != 0)
        fileName = _logID.ToString() + "-" + fileName;

      fullPath = System.IO.Path.Combine(path, fileName);
      // Appends when the file exists, and otherwise creates it; neither branch adds a line break
      // of its own.
      if (File.Exists(fullPath))
      {
        using (StreamWriter w = File.AppendText(fullPath))
        {
          w.Write(message);
          w.Close();
        }
      }
      else
      {
        using (StreamWriter w = File.CreateText(fullPath))
        {
          w.Write(message);
          w.Close();
        }
      }
    }
  }
}
