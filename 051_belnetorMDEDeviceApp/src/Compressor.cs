/*
 * Packs a byte array as a 4-byte length prefix followed by its GZip-compressed bytes, and unpacks
 * that layout again. Decompress reads the prefix as the output size, so it only fits data made by
 * Compress. File decompression is passed on to a Utility type loaded by reflection.
 */
using System;
using System.Text;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using belnetor.MDE.Interface;


namespace belnetor.MDE.Device.App
{
    public class Compressor
    {
        public static byte[] Compress(byte[] buffer)
        {
            MemoryStream ms = new MemoryStream();
            // leaveOpen is true so that Close can flush the last compressed block while ms stays
            // readable; reading ms before Close would miss data.
            GZipStream zip = new GZipStream(ms, CompressionMode.Compress, true);
            zip.Write(buffer, 0, buffer.Length);
            zip.Close();
            ms.Position = 0;
            MemoryStream outStream = new MemoryStream();
            byte[] compressed = new byte[ms.Length];
            ms.Read(compressed, 0, compressed.Length);
            // Example: a 1000-byte input that compresses to 60 bytes gives 64 bytes, with bytes 0
            // to 3 holding 1000 in BitConverter byte order.
            byte[] gzBuffer = new byte[compressed.Length + 4];
            System.Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length);
            System.Buffer.BlockCopy(BitConverter.GetBytes(buffer.Length), 0, gzBuffer, 0, 4);
            return gzBuffer;
        }

        public static byte[] Decompress(byte[] gzBuffer)
        {
            MemoryStream ms = new MemoryStream();
            int msgLength = BitConverter.ToInt32(gzBuffer, 0);
            ms.Write(gzBuffer, 4, gzBuffer.Length - 4);

            byte[] buffer = new byte[msgLength];

            ms.Position = 0;
            GZipStream zip = new GZipStream(ms, CompressionMode.Decompress);
            int offset = 0;
            int read;
            // Read may return fewer bytes than asked, so this loops; if the stream ends early, the
            // rest of buffer stays zero.
            while (offset < buffer.Length && (read = zip.Read(buffer, offset, buffer.Length - offset)) > 0)
                offset += read;

            return buffer;
        }

        public static string DecompressFile(string sourceFile, string destinationFile)
        {
            // The assembly and type are resolved by name at run time and cast to IUtility.
            Assembly a = Assembly.Load("belnetor.MDE.Sys");
            IUtility utility = (IUtility)a.CreateInstance("belnetor.MDE.Sys.Utility");

            destinationFile = utility.DecompressFile(sourceFile, destinationFile);
            return destinationFile;
        }
    }

}
