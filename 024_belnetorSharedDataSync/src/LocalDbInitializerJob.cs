/*
 * Builds a local database file in a working directory and can also write a gzipped copy next to
 * it. CreateDb serializes runs through a named semaphore, resolves the engine's initializer, has
 * it write the file and returns the file's path. The file name is built from the template, app,
 * version and engine. GetFullFileName computes the same path, or the matching .gz path, without
 * creating anything, so callers can find a file that an earlier run produced.
 */
using System;
using System.Data;
using System.IO;
using System.IO.Compression;
using System.Threading;
using NLog;

namespace belnetor.Shared.Data.Sync
{
    public class LocalDbInitializerJob
    {
        static readonly Logger logger = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Resolved from the process's current directory when the job object is constructed, not
        /// when a method is called.
        /// </summary>
        private readonly string defaultWorkingPath = Path.Combine(Environment.CurrentDirectory, "SyncTransfer");
        private void Gzip(string file)
        {
            var fi = new FileInfo(file);
            string ext = fi.Extension;
            // The last extension is swapped for .gz, so C:\w\data_Shop_2_Sqlite.db compresses to
            // C:\w\data_Shop_2_Sqlite.gz, and the original file stays in place.
            string nfile = fi.FullName.Substring(0, fi.FullName.Length - ext.Length) + ".gz";
            
            using (FileStream originalFileStream = fi.OpenRead())
            {
                using (FileStream compressedFileStream = File.Open(nfile, FileMode.Create))
                {
                    using (GZipStream theStream = new GZipStream(compressedFileStream, CompressionMode.Compress))
                    {
                        try
                        {
                            originalFileStream.CopyTo(theStream);
                        }
                        catch (Exception e)
                        {
                            logger.Error(e);
                            throw;
                        }
                    }
                }
            }
        }

        private string GetFileName(string fileNameTemplate, string appName, string appVersion, DatabaseEngine engine)
        {
            // Example: template "data", app "Shop", version "2" and Sqlite give
            // "data_Shop_2_Sqlite.db", with the engine written as its enum name.
            return $"{fileNameTemplate}_{appName}_{appVersion}_{engine}.{SyncTemplateData.GetFileExtension(engine)}";
        }

        public string GetFullFileName(string fileNameTemplate, string appName, string appVersion, DatabaseEngine engine, string workingPath = null, bool zipped = false)
        {
            if (string.IsNullOrWhiteSpace(workingPath)) workingPath = defaultWorkingPath;
            
            var name = Path.Combine(workingPath, GetFileName(fileNameTemplate, appName, appVersion, engine));

            if (!zipped) return name;
            
            var fi = new FileInfo(name);
            string ext = fi.Extension;
            // This uses the same extension swap as Gzip, so it returns exactly the path that Gzip
            // writes.
            return name.Substring(0, name.Length - ext.Length) + ".gz";
        }

        public Semaphore GetSemaphore()
        {
            // The semaphore is named with a count of one, so every caller that opens "CreateDB"
            // shares one slot. Each call returns a new handle, which the caller must dispose.
            return new Semaphore(1, 1, "CreateDB");
        }

        public string CreateDb(IDbConnection conn, string fileNameTemplate, string appName, string appVersion, DatabaseEngine engine, bool zip = false, string workingPath = null)
        {
            Semaphore sem = GetSemaphore();
            bool acquired = false;
            try
            {
                // WaitOne without a timeout blocks until whoever holds the slot releases it.
                acquired = sem.WaitOne();
                if (string.IsNullOrWhiteSpace(workingPath)) workingPath = defaultWorkingPath;

                if (!Directory.Exists(workingPath))
                    Directory.CreateDirectory(workingPath);

                var request = new SyncRequest()
                {
                    AppName = appName,
                    AppVersion = appVersion,
                    DatabaseEngine = engine
                };

                //create new file with synctable
                IAppLocalDbInitializer initializer = AppDbInitializerProvider.Get(engine);
                var filePath = GetFullFileName(fileNameTemplate, appName, appVersion, engine, workingPath);
                initializer.CreateLocalDbFile(filePath, conn, request);
                // Compression runs after the initializer has closed the file. The returned path is
                // still the uncompressed file, even when zip is set.
                if(zip) Gzip(filePath);
                return filePath;

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // The count is released only if this call actually took it, so a wait that threw
                // never releases a slot it never held.
                if (acquired) sem.Release();
                sem?.Dispose();
            }

        }
    }
}
