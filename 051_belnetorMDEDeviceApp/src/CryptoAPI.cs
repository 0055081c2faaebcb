/*
 * Imports every certificate from a PFX file on disk into the current user's personal ("MY")
 * certificate store through crypt32 P/Invoke. ImportPFXCertificate reads the file with GetFile and
 * copies the bytes into unmanaged memory described by a CRYPT_DATA_BLOB. It checks the blob's
 * format, loads it into a temporary in-memory store with a null password, then walks that store
 * and adds each certificate to the opened system store, replacing matching entries. Failures come
 * back as false plus a message in errorInfo rather than as exceptions.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// CryptoAPI imports for importing PFX certificates into the personal certificate store.
    /// </summary>
    class CryptoAPI
    {
        /// <summary>
        /// Passed to PFXImportCertStore so that imported private keys are placed in the current
        /// user's key containers.
        /// </summary>
        private const uint CRYPT_USER_KEYSET = 0x00001000;

        /// <summary>
        /// Used as a predefined provider ID cast to IntPtr in place of a provider name string;
        /// together with the flag below and "MY" it selects the current user's personal system
        /// store.
        /// </summary>
        private const int CERT_STORE_PROV_SYSTEM_W = 10;

        private const uint CERT_SYSTEM_STORE_CURRENT_USER = 0x00010000;

        /// <summary>
        /// Of these dispositions, the import loop passes only CERT_STORE_ADD_REPLACE_EXISTING.
        /// </summary>
        private const int CERT_STORE_ADD_NEW = 1;
        private const int CERT_STORE_ADD_USE_EXISTING = 2;
        private const int CERT_STORE_ADD_REPLACE_EXISTING = 3;
        private const int CERT_STORE_ADD_ALWAYS = 4;
        private const int CERT_STORE_ADD_REPLACE_EXISTING_INHERIT_PROPERTIES = 5;
        private const int CERT_STORE_ADD_NEWER = 6;
        private const int CERT_STORE_ADD_NEWER_INHERIT_PROPERTIES = 7;

        /// <summary>
        /// Checks only that the bytes look like a PFX blob; no password is involved.
        /// </summary>
        [DllImport("crypt32.dll", SetLastError = true)]
        public static extern bool PFXIsPFXBlob(
            ref CRYPT_DATA_BLOB pPfx
        );

        [DllImport("crypt32.dll", CharSet = CharSet.Auto)]
        public static extern IntPtr CertOpenStore(
          System.IntPtr lpszStoreProvider,
          int dwMsgAndCertEncodingType,
          System.IntPtr hCryptProv,
          uint dwFlags,
          String pvPara
            );

        /// <summary>
        /// Returns nonzero on success, so the caller compares the result with 0; the zero
        /// ppStoreContext means no copy of the added context is handed back.
        /// </summary>
        [DllImport("crypt32.dll", SetLastError = true)]
        public static extern int CertAddCertificateContextToStore(
          IntPtr hCertStore,
          System.IntPtr pCertContext,
          int dwAddDisposition,
          System.IntPtr ppStoreContext);

        /// <summary>
        /// Each call frees the previous context it is given and returns the next one, or zero once
        /// the store is exhausted.
        /// </summary>
        [DllImportAttribute("crypt32.dll", SetLastError = true)]
        public static extern IntPtr CertEnumCertificatesInStore(IntPtr hCertStore, IntPtr pPrevCertContext);

        [DllImport("crypt32.dll", SetLastError = true)]
        public static extern bool CertCloseStore(IntPtr hCertStore, uint dwFlags);

        [DllImport("crypt32.dll", SetLastError = true)]
        public static extern bool CertFreeCertificateContext(IntPtr hCertStore);

        /// <summary>
        /// Returns a handle to an in-memory store, or zero with the Win32 last error set.
        /// </summary>
        [DllImport("crypt32.dll", SetLastError = true)]
        public static extern IntPtr PFXImportCertStore(
          ref CRYPT_DATA_BLOB pPfx,
          [MarshalAs(UnmanagedType.LPWStr)] string szPassword,
          uint dwFlags);

        //********************************************************************
        // helper struct for BLOB manipulations
        [StructLayout(LayoutKind.Sequential)]
        public struct CRYPT_DATA_BLOB
        {
            /// <summary>
            /// Number of bytes at pbData.
            /// </summary>
            public Int32 cbData;
            /// <summary>
            /// Points to unmanaged memory from AllocHGlobal that the caller releases with
            /// FreeHGlobal.
            /// </summary>
            public IntPtr pbData;
        }

        public static bool ImportPFXCertificate(string certificatePath, out string errorInfo)
        {
            // Success paths leave errorInfo empty.
            errorInfo = string.Empty;
            try
            {
                bool bOk = true;

                byte[] certificateBytes = GetFile(certificatePath);

                // A missing file (null from GetFile) and an empty file both end here.
                if (certificateBytes == null || certificateBytes.Length == 0)
                {
                    throw new Exception("Cannot open Certificate File\n" + certificatePath);
                }

                // Prepare the certificate CRYPT_DATA_BLOB
                CRYPT_DATA_BLOB cryptImpPFX = new CRYPT_DATA_BLOB();

                // The blob holds a raw pointer, so the managed bytes are copied into HGlobal
                // memory before any crypt32 call.
                cryptImpPFX.cbData = certificateBytes.Length;
                cryptImpPFX.pbData = Marshal.AllocHGlobal(certificateBytes.Length);
                Marshal.Copy(certificateBytes, 0, cryptImpPFX.pbData, certificateBytes.Length);

                // Check if we have a valid certificate
                if (!PFXIsPFXBlob(ref cryptImpPFX))
                {
                    throw new Exception("Invalid Certificate File\n" + certificatePath);
                }

                // Handles start at zero so the cleanup below can tell which ones were actually
                // opened.
                IntPtr hTempCertStore = IntPtr.Zero;
                IntPtr pCertContext = IntPtr.Zero;
                IntPtr hp7m = IntPtr.Zero;
                // The certificate's password.
                string szPassword = null;

                // Load the certificate into a memory based X509 certificate store
                hTempCertStore = PFXImportCertStore(ref cryptImpPFX, szPassword, CRYPT_USER_KEYSET);
                
                szPassword = null;

                // The error text is built from the last Win32 error before the blob memory is
                // released and the exception is thrown.
                if (hTempCertStore == IntPtr.Zero)
                {
                    string errorMessage = new System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error()).Message;
                    Marshal.FreeHGlobal(cryptImpPFX.pbData);
                    throw new Exception("Failed import Certificate File\n" + errorMessage);
                }

                // Once the temporary store exists, the blob memory is no longer needed.
                Marshal.FreeHGlobal(cryptImpPFX.pbData);

                // Open the personal my certificate store of the user
                hp7m = CertOpenStore(new IntPtr(CERT_STORE_PROV_SYSTEM_W), 0, IntPtr.Zero, CERT_SYSTEM_STORE_CURRENT_USER, "MY");

                // A failure here does not throw; it falls through so the temporary store is still
                // closed.
                if (hp7m == IntPtr.Zero)
                {
                    errorInfo = "Failed to open personal store:\n" + new System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error()).Message;
                    bOk = false;
                }
                else
                {
                    // Passing the previous context lets the API free it, so the loop ends with
                    // pCertContext back at zero.
                    while ((pCertContext = CertEnumCertificatesInStore(hTempCertStore, pCertContext)) != IntPtr.Zero)
                    {
                        // Add to persitant HP7M store
                        bool bAdded = CertAddCertificateContextToStore(hp7m, pCertContext, CERT_STORE_ADD_REPLACE_EXISTING, IntPtr.Zero) != 0;
                        // A failed add does not stop the loop, and errorInfo keeps only the latest
                        // failure; with three certificates where the first two fail, it holds the
                        // second one's message.
                        if (!bAdded)
                        {
                            errorInfo = "Failed to add personal certificate:\n" + new System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error()).Message;
                            bOk = false;
                        }
                    }
                }

                // Free memory
                if (pCertContext != IntPtr.Zero)
                {
                    CertFreeCertificateContext(pCertContext);
                }

                if (hTempCertStore != IntPtr.Zero)
                {
                    CertCloseStore(hTempCertStore, 0);
                }

                if (hp7m != IntPtr.Zero)
                {
                    CertCloseStore(hp7m, 0);
                }

                // True only if the personal store opened and every add succeeded.
                return (bOk);
            } // END try
            catch (Exception ex)
            {
                // Every thrown error, including file and format errors carrying the path, becomes
                // errorInfo.
                errorInfo = ex.Message;
                return false;
            }
        } // END ImportPFXCertificate

        /*
        Checks if a file exists and returns its contents.
        */
        private static byte[] GetFile(string filename)
        {
            // Null here is reported by the caller as "Cannot open Certificate File".
            if (!File.Exists(filename))
                return null;

            Stream stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
            // The stream length is cast to int to size the buffer.
            int length = (int)stream.Length;

            byte[] bytes = new byte[length];

            stream.Seek(0, SeekOrigin.Begin);
            stream.Read(bytes, 0, length);
            stream.Close();

            return bytes;
        }
    } // END class CryptoAPI
} // END namespace belnetor.MDE.Device.App
