// Stand-in for the RFID reader hardware (054 ZensaLix, 055 UHFdevices): the simulated reader, reachable on loopback TCP or a pty.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Threading;

namespace RfidReaderSimulator
{
    public enum ReaderKind
    {
        /// <summary>Hex frame protocol (054 QuasarMR1, QuasarSR).</summary>
        HexFrame,
        /// <summary>ISO 15693 text protocol (054 QuasarMX, QR15, DeskID_ISO).</summary>
        AsciiHf,
        /// <summary>EPC Gen2 text protocol (055 DeskID_UHF).</summary>
        Uhf
    }

    public class RfidReaderSim : IDisposable
    {
        public readonly ReaderKind Kind;
        public readonly string Serial;
        public readonly List<HfTag> HfTags = new List<HfTag>();
        public readonly List<UhfTag> UhfTags = new List<UhfTag>();
        TcpListener _listener;
        int _ptyMaster = -1, _ptySlave = -1;
        volatile bool _stopped;

        public RfidReaderSim(ReaderKind kind, string serial)
        {
            Kind = kind;
            Serial = serial;
        }

        ReaderSession Session(Stream stream)
        {
            switch (Kind)
            {
                case ReaderKind.HexFrame: return new HexFrameReader(this, stream);
                case ReaderKind.AsciiHf: return new AsciiHfReader(this, stream);
                default: return new UhfReader(this, stream);
            }
        }

        /// <summary>Listens on a loopback address (port 0 picks a free one); returns the port.</summary>
        public int ListenTcp(int port, string address = "127.0.0.1")
        {
            _listener = new TcpListener(IPAddress.Parse(address), port);
            _listener.Start();
            new Thread(() =>
            {
                try
                {
                    while (!_stopped)
                    {
                        var client = _listener.AcceptTcpClient();
                        client.NoDelay = true;
                        new Thread(() => { using (client) Session(client.GetStream()).Run(); }) { IsBackground = true }.Start();
                    }
                }
                catch (SocketException) { }
                catch (ObjectDisposedException) { }
            }) { IsBackground = true }.Start();
            return ((IPEndPoint)_listener.LocalEndpoint).Port;
        }

        /// <summary>Opens a pseudo terminal for serial-only readers; returns the device path to hand the driver as port name.</summary>
        public string OpenPty()
        {
            _ptyMaster = posix_openpt(2 /* O_RDWR */ | 256 /* O_NOCTTY */);
            if (_ptyMaster < 0 || grantpt(_ptyMaster) != 0 || unlockpt(_ptyMaster) != 0) throw new IOException("no pseudo terminal");
            string path = Marshal.PtrToStringAnsi(ptsname(_ptyMaster));
            // keep the slave open in raw mode, so the line stays up while the driver opens and closes it
            _ptySlave = open(path, 2 | 256);
            var termios = Marshal.AllocHGlobal(256);
            try
            {
                tcgetattr(_ptySlave, termios);
                // Baud rate, parity and handshake that the driver sets on the pty are accepted but
                // have no effect, so a mismatch that would garble data on a real serial line goes
                // unnoticed here.
                cfmakeraw(termios);
                tcsetattr(_ptySlave, 0, termios);
            }
            finally { Marshal.FreeHGlobal(termios); }
            new Thread(() => Session(new PtyStream(_ptyMaster)).Run()) { IsBackground = true }.Start();
            return path;
        }

        public void Dispose()
        {
            _stopped = true;
            _listener?.Stop();
            if (_ptySlave >= 0) close(_ptySlave);
            if (_ptyMaster >= 0) close(_ptyMaster);
        }

        [DllImport("libc")] static extern int posix_openpt(int flags);
        [DllImport("libc")] static extern int grantpt(int fd);
        [DllImport("libc")] static extern int unlockpt(int fd);
        [DllImport("libc")] static extern IntPtr ptsname(int fd);
        [DllImport("libc")] static extern int open(string path, int flags);
        [DllImport("libc")] internal static extern int close(int fd);
        [DllImport("libc")] static extern int tcgetattr(int fd, IntPtr termios);
        [DllImport("libc")] static extern int tcsetattr(int fd, int when, IntPtr termios);
        [DllImport("libc")] static extern void cfmakeraw(IntPtr termios);
        [DllImport("libc")] internal static extern IntPtr read(int fd, byte[] buffer, IntPtr count);
        [DllImport("libc")] internal static extern IntPtr write(int fd, byte[] buffer, IntPtr count);

        /// <summary>The master side of the pty as a stream.</summary>
        class PtyStream : Stream
        {
            readonly int _fd;
            public PtyStream(int fd) { _fd = fd; }
            public override int Read(byte[] buffer, int offset, int count)
            {
                var b = new byte[count];
                long n = (long)RfidReaderSim.read(_fd, b, (IntPtr)count);
                // A failed read (-1) is returned as end of stream, where FileStream would throw
                // IOException; either way Run ends the session.
                if (n <= 0) return 0;
                Array.Copy(b, 0, buffer, offset, (int)n);
                return (int)n;
            }
            public override void Write(byte[] buffer, int offset, int count)
            {
                var b = new byte[count];
                Array.Copy(buffer, offset, b, 0, count);
                // The count that write returns is not checked, so a partial or failed write is
                // lost without notice, unlike FileStream, which writes every byte or throws.
                RfidReaderSim.write(_fd, b, (IntPtr)count);
            }
            public override void Flush() { }
            public override bool CanRead => true;
            public override bool CanWrite => true;
            public override bool CanSeek => false;
            public override long Length => throw new NotSupportedException();
            public override long Position { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
            public override long Seek(long offset, SeekOrigin origin) => throw new NotSupportedException();
            public override void SetLength(long value) => throw new NotSupportedException();
        }
    }
}
