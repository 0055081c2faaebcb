/*
 * Copies streams into files, reads whole files into byte arrays, and turns a file of encoded lines
 * into a plain text file. SendSqlFail calls DecryptFile, which passes each line through
 * Tools.FromBase64String and hands the result to saveText to add to the target file. The source
 * file is deleted only when every line was written and nothing threw. Errors on that path go to
 * Log.Save and come back as a false result instead of an exception.
 */
using System;
using System.IO;
using System.Text;

namespace belnetor.MDE.Device.App
{
    internal static class FileManager
    {
        public static void Save(string filename, Stream stream)
        {
            // FileMode.Create truncates an existing file, so the target ends up holding only the
            // stream's bytes.
            var fs = new FileStream(filename, FileMode.Create);
            var buffer = new byte[4096];

            // Copies in chunks of up to 4096 bytes until Read returns 0, the end of the stream; a
            // short read still writes exactly numBytes bytes.
            var numBytes = stream.Read(buffer, 0, buffer.Length);
            while (numBytes > 0)
            {
                fs.Write(buffer, 0, numBytes);
                numBytes = stream.Read(buffer, 0, buffer.Length);
            }
            fs.Close();
        }
        public static byte[] ReadFully(string input)
        {
            var fileStream = new FileStream(input, FileMode.Open);
            var br = new BinaryReader(fileStream);
            // The array is sized once from the file length, so a 0-byte file gives an empty array.
            var buffer = new byte[fileStream.Length];

            for (long i = 0; i < fileStream.Length; i++)
            {
                buffer[i] = br.ReadByte();
            }
            fileStream.Close();
            br.Close();
            return buffer;
        }
        public static void SendSqlFail(string fileName, string newFileName)
        {
            // A missing source file is skipped without any log entry.
            if (!File.Exists(fileName)) return;

            //verschlüsselte Datei wieder Entschlüsseln
            bool Ok =DecryptFile(fileName, newFileName);
            // An empty source file makes DecryptFile return true, so the source is deleted and no
            // target file is created.
            if (Ok) File.Delete(fileName);
        }
        public static bool DecryptFile(string fileName, string filename2)
        {
            bool Ok = true;
            string line = string.Empty;
            try
            {
                using (StreamReader srSource = new StreamReader(fileName, System.Text.Encoding.UTF8))
                {
                    // Peek returns -1 at the end of the stream, so the loop runs once per
                    // remaining line.
                    while (srSource.Peek() >= 0)
                    {
                        line = srSource.ReadLine();
                        line = Tools.FromBase64String(line);
                        // Stops at the first line that can't be written; lines already written
                        // stay in the target file.
                        if (!saveText(filename2, line)) { Ok = false; break; }
                    }
                }
            }
            catch (Exception ex)
            {
                Ok = false;
                Log.Save(ex.Message);
            }
            return Ok;
        }
        private static bool saveText(string fileName, string sql)
        {
            bool Ok = true;
            try
            {
                // Creates the file on the first write and appends after that, so a second run adds
                // its lines after any existing content.
                if (!File.Exists(fileName))
                {
                    using (StreamWriter sw = File.CreateText(fileName))
                    {
                        sw.WriteLine(sql);
                        sw.Close();
                    }
                }
                else
                {
                    using (StreamWriter sw = File.AppendText(fileName))
                    {
                        sw.WriteLine(sql);
                        sw.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                Ok = false;
                Log.Save(ex.Message);
            }
            return Ok;
        }
    }
}
