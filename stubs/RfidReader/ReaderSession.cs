// Stand-in for the RFID reader hardware (054 ZensaLix, 055 UHFdevices): one host connection to the simulated reader.
using System;
using System.IO;
using System.Text;
using System.Threading;

namespace RfidReaderSimulator
{
    /// <summary>Reads commands ended by CR from the host, answers them, and runs the reader's continuous modes.</summary>
    internal abstract class ReaderSession
    {
        readonly Stream _stream;
        readonly string _terminator;
        protected readonly object Sync = new object();
        volatile bool _continuous;
        Thread _worker;

        protected ReaderSession(Stream stream, string terminator)
        {
            _stream = stream;
            _terminator = terminator;
        }

        protected abstract void Handle(string command);

        public void Run()
        {
            var line = new StringBuilder();
            var buffer = new byte[256];
            try
            {
                int n;
                while ((n = _stream.Read(buffer, 0, buffer.Length)) > 0)
                {
                    for (int i = 0; i < n; i++)
                    {
                        char c = (char)buffer[i];
                        if (c == '\r')
                        {
                            string cmd = line.ToString().Trim();
                            line.Clear();
                            if (cmd.Length > 0) lock (Sync) Handle(cmd);
                        }
                        else if (c != '\n') line.Append(c);
                    }
                }
            }
            catch (IOException) { }
            catch (ObjectDisposedException) { }
            finally { StopContinuous(); }
        }

        protected void Reply(string text)
        {
            var bytes = Encoding.ASCII.GetBytes(text + _terminator);
            try { _stream.Write(bytes, 0, bytes.Length); _stream.Flush(); }
            catch (IOException) { }
            catch (ObjectDisposedException) { }
        }

        protected bool Continuous => _continuous;

        /// <summary>Repeats one pass every 50 ms until stopped or until the pass returns false.</summary>
        protected void StartContinuous(Func<bool> pass)
        {
            _continuous = true;
            _worker = new Thread(() =>
            {
                while (_continuous)
                {
                    lock (Sync)
                    {
                        if (!_continuous) break;
                        if (!pass()) { _continuous = false; break; }
                    }
                    Thread.Sleep(50);
                }
            }) { IsBackground = true };
            _worker.Start();
        }

        /// <summary>Ends a continuous mode; called with Sync held or from the reading thread.</summary>
        protected void StopContinuous() => _continuous = false;
    }
}
