/*
 * Encrypts and decrypts text with TripleDES using a key and IV that are Base64-decoded, after
 * trimming, from the application's resources when the class is first used. EncryptText turns a
 * UTF-8 string into Base64 ciphertext, and DecryptText reverses this. Both return an empty string
 * for empty input. On a CryptographicException both log the error and return null, while other
 * exceptions propagate to the caller.
 */
namespace belnetor.MDE.Device.App
{
    using System;
    using System.IO;
    using System.Security.Cryptography;

    class TrippleDESCSP
    {
        #region DES CryptoServiceProvider Encrypt method.

        /// <summary>
        /// The key and IV are static, so every call shares them. Text can only be decrypted with
        /// the same resource values that were used to encrypt it.
        /// </summary>
        private static byte[] Key = Convert.FromBase64String(belnetor.MDE.Device.App.Properties.Resources.rgbKey.Trim());
        private static byte[] IV = Convert.FromBase64String(belnetor.MDE.Device.App.Properties.Resources.rgbIV.Trim());

        public static string EncryptText(string data)
        {
            // Empty input returns an empty string without being encrypted, so "" round-trips
            // through DecryptText unchanged.
            if (data == String.Empty)
                return String.Empty;

            try
            {
                // Create a memory stream
                MemoryStream MemStream = new MemoryStream();

                // Create Crypto stream
                CryptoStream CryStream = new CryptoStream(MemStream, new TripleDESCryptoServiceProvider().CreateEncryptor(Key, IV), CryptoStreamMode.Write);

                // Data to bytes
                byte[] RawData = System.Text.Encoding.UTF8.GetBytes(data);
                
                // Write bytes to CryptoStream
                CryStream.Write(RawData, 0, RawData.Length);
                
                // Flush the final block
                CryStream.FlushFinalBlock();
                // Save Memory Stream data to byte array
                byte[] encBuf = MemStream.ToArray();
                // ToArray is taken after FlushFinalBlock has written the padded last block;
                // without the flush, the output would be missing its final block.
                CryStream.Close();
                // Close the memory stream
                MemStream.Close();

                // Return bytes as a Base64 string
                return Convert.ToBase64String(encBuf);
            }
            catch (CryptographicException e)
            {
                //Log verschlüsselungsfehler
                Log.Save("EncryptText\r\n" + e.Message);
                return null;
            }
        }

        #endregion

        #region DES CryptoServiceProvider Decrypt method.

        public static string DecryptText(string Data)
        {
            if (Data == String.Empty)
                return String.Empty;

            try
            {
                // Convert string to bytes
                byte[] RawData = Convert.FromBase64String(Data);
                // Create a memory stream
                MemoryStream MemStream = new MemoryStream(RawData);
                // The buffer is sized to the ciphertext length, and that length includes padding.
                // After decryption, the unused tail of the buffer stays zero.
                Byte[] StreamBlock = new Byte[MemStream.Length];
                // Create a crypto stream
                CryptoStream CryStream = new CryptoStream(MemStream, new TripleDESCryptoServiceProvider().CreateDecryptor(Key, IV), CryptoStreamMode.Read);

                // Read from the stream
                CryStream.Read(StreamBlock, 0, StreamBlock.Length);
                int iLength = StreamBlock.Length;


                // The loop counts back from the end, decreasing iLength for each trailing zero
                // byte until it reaches a nonzero byte. For example, 16 bytes of ciphertext
                // decrypting to 11 bytes leave 5 zeros, so iLength goes from 16 to 11.
                for (int i = StreamBlock.Length; i > -1; i--)
                {
                    if (StreamBlock[i-1] != 0)
                    {
                        break;
                    }
                    if (StreamBlock[i-1] == 0)
                    {
                        iLength--;
                    }
                }

                string data = System.Text.Encoding.UTF8.GetString(StreamBlock, 0, iLength);
                return data;
            }
            catch (CryptographicException e)
            {
                //Log entschlüsselungsfehler
                Log.Save("DecryptText\r\n" + e.Message);

                // Only CryptographicException is caught here. A FormatException from invalid
                // Base64 input is not caught and reaches the caller.
                return null;
            }
        }

        #endregion
    }
}
