/*
 * Wraps GZip compression with a 4-byte prefix that holds the uncompressed length, written and read
 * with BitConverter in the machine's byte order. Decompress uses that prefix to size its output
 * buffer, so it expects buffers laid out as Compress writes them.
 */
using System;
using System.Data;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace belnetor.MDE.BelegeTools
{
    public class Compressor
    {
        public static byte[] Compress(byte[] buffer)
        {
            if (buffer == null) return null;
            MemoryStream ms = new MemoryStream();
            // leaveOpen is true so the MemoryStream can still be read after Close, which flushes
            // the final GZip block and footer.
            GZipStream zipStream = new GZipStream(ms, CompressionMode.Compress, true);
            zipStream.Write(buffer, 0, buffer.Length);
            zipStream.Close();
            ms.Position = 0;
            byte[] compressed = new byte[ms.Length];
            ms.Read(compressed, 0, compressed.Length);
            // Example: 1000 input bytes that compress to 300 give a 304-byte result whose first
            // four bytes encode 1000.
            byte[] gzBuffer = new byte[compressed.Length + 4];
            System.Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length);
            System.Buffer.BlockCopy(BitConverter.GetBytes(buffer.Length), 0, gzBuffer, 0, 4);
            return gzBuffer;
        }

        public static byte[] Decompress(byte[] gzBuffer)
        {
            if (gzBuffer == null) return null;
            MemoryStream ms = new MemoryStream();
            int msgLength = BitConverter.ToInt32(gzBuffer, 0);
            ms.Write(gzBuffer, 4, gzBuffer.Length - 4);
            byte[] buffer = new byte[msgLength];
            ms.Position = 0;
            GZipStream zipStream = new GZipStream(ms, CompressionMode.Decompress);
            int totalRead = 0;
            // Read may return fewer bytes than asked, so it loops until the buffer is full; if the
            // stream ends early, the rest of the buffer stays zero.
            while (totalRead < buffer.Length)
            {
                int read = zipStream.Read(buffer, totalRead, buffer.Length - totalRead);
                if (read == 0) break;
                totalRead += read;
            }
            return buffer;
        }
    }
}
