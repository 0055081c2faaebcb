/*
 * Serves files from the OUT folder beside the executing assembly, where DataHelper places the
 * zipped databases, as read-only streams for REST download.
 */
using System;
using System.IO;
using System.Reflection;
using belnetor.MDE.BelegeTools;
using System.ServiceModel;

namespace belnetor.MDE.BelegeServices
{
    public class FileTransferService : IFileTransfer
    {
        public Stream GetDatabaseFile(string fileName)
        {
            var assembly = Assembly.GetExecutingAssembly();
            var fileLocation = assembly.Location;
            var rootFolder = Path.Combine(Path.GetDirectoryName(fileLocation), "OUT");
            // GetFullPath resolves ".." in fileName, and rootPath ends with a separator. So
            // "..\x", or a file in a sibling folder such as OUTX, fails the StartsWith test and
            // throws before any file is opened. A missing file inside OUT makes File.Open throw
            // FileNotFoundException.
            var filePath = Path.GetFullPath(Path.Combine(rootFolder, fileName));
            var rootPath = Path.GetFullPath(rootFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;

            Tools.LogSave("FileTransferService.GetDatabaseFile-" + filePath);

            if (!filePath.StartsWith(rootPath, StringComparison.OrdinalIgnoreCase))
                throw new UnauthorizedAccessException("Ungültiger Dateiname: " + fileName);

            // The host may keep the returned stream open after the reply (Mono's WCF does): further downloads
            // and a rebuild of the zip must still be possible meanwhile.
            return File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Read | FileShare.Delete);
        }
        public void UploadFile(System.IO.Stream file)
        {
            string fileName = "bla.sql";
            FileStream fileStream = null;
            Stream sourceStream = file;

            string filePath = Directory.GetCurrentDirectory();

            // Create stream writing target file (with non-shared write access permissions)
            if (!Directory.Exists(filePath + "\\IN"))
            {
                Directory.CreateDirectory(filePath + "\\IN");
            }
            string targetPath = Path.Combine(filePath + "\\IN", fileName);
            using (fileStream = new FileStream(targetPath, FileMode.Create,
                                FileAccess.Write, FileShare.None))
            {
                byte[] buffer = new byte[65000];
                int bytesRead = 0;

                while ((bytesRead = sourceStream.Read(buffer, 0, 65000)) > 0)
                {
                    //Write to target
                    fileStream.Write(buffer, 0, bytesRead);
                }

                fileStream.Close();
                sourceStream.Close();
            }
        }
    }
}
