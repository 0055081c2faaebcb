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

    /// <summary>
    /// The text protocol: commands and answers are "TEXT CRC" lines (Crc.Text over the text and its trailing blank).
    /// A wrong checksum answers CCE; during a continuous mode (CNR) only BRK is taken, answered BRA.
    /// </summary>
    internal abstract class TextSession : ReaderSession
    {
        protected TextSession(Stream stream) : base(stream, "\r") { }

        protected void Answer(string text) => Reply(text + " " + Crc.Text(text + " "));

        protected abstract void Command(string[] words);

        protected override void Handle(string line)
        {
            int blank = line.LastIndexOf(' ');
            if (blank < 0 || Crc.Text(line.Substring(0, blank + 1)) != line.Substring(blank + 1)) { Answer("CCE"); return; }
            var words = line.Substring(0, blank).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (!Continuous) Command(words);
            else if (words[0] == "BRK") { StopContinuous(); Answer("BRA"); }
        }
    }
}
