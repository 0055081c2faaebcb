namespace ZensaLix
{
    using System;
    using System.IO;
    using System.Net;
    using System.Net.Sockets;
    using System.Text;

    /// <summary>
    /// Defines the <see cref="Ethernet2Device" />.
    /// </summary>
    internal class Ethernet2Device : ICommunicationInterface
    {
        #region Fields

        /// <summary>
        /// Static, unlike SerialDevice which keeps its terminator on the port: setnewline on one
        /// Ethernet2Device changes the terminator for all of them.
        /// </summary>
        private static string _newlinestring = "\r";

        /// <summary>
        /// Kept per instance; partial data left by a timed-out read is prefixed to the next
        /// read() on the same connection.
        /// </summary>
        private string _remainsstring = "";

        internal static bool _debug = false;

        private StreamReader in_eth;

        private StreamWriter out_eth;

        private Socket _Clientsocket;

        private NetworkStream socketStream;

        #endregion

        #region Public Methods

        /// <summary>
        /// The Debug.
        /// </summary>
        /// <param name="value">The value<see cref="bool" />.</param>
        public void Debug(bool value)
        {
            _debug = value;
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="Ethernet2Device"/> class.
        /// </summary>
        /// <param name="address">The address<see cref="string"/>.</param>
        /// <param name="TCPPort">The TCPPort<see cref="int"/>.</param>
        public Ethernet2Device(string address, int TCPPort)
        {
            ArgumentNullException nullex = null;


            // generate IP adress and endpoint
            if (address == null)
            {
                nullex = new ArgumentNullException("address", "Setting up ethernet connection to the device failed - no IP address given!");
                throw nullex;
            }

            // Only a numeric IP address is accepted; a host name fails TryParse and throws
            // ArgumentException.
            if (!IPAddress.TryParse(address, out IPAddress ip))
            {
                ArgumentException e = new ArgumentException("Setting up ethernet connection to the device failed (wrong IP address / TCP port given?)!");
                throw e;
            }

            // Port 0 is rejected as well as values above 65535, so only 1 to 65535 gets through.
            if (TCPPort < 1 || TCPPort > 65535)
            {
                throw new ArgumentOutOfRangeException("TCPPort", "The TCP Port number has to be between 1 and 65535!");
            }

            IPEndPoint iep = new IPEndPoint(ip, TCPPort);

            //generate socket
            _Clientsocket = new Socket(iep.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
            try
            {
                _Clientsocket.Connect(iep);
            }
            catch (Exception e)
            {
                throw new InvalidOperationException("Connecting to the remote device failed!", e);
            }

            // If the socket is not connected here the streams stay null, and send, read and
            // CloseConnection would then fail with NullReferenceException.
            if (_Clientsocket.Connected)
            {
                //open connection
                this.socketStream = new NetworkStream(_Clientsocket);
                // A read that waits over 400 ms raises IOException, which read() turns into a
                // TimeoutException.
                this.socketStream.ReadTimeout = 400;
                this.in_eth = new StreamReader(this.socketStream);
                this.out_eth = new StreamWriter(this.socketStream);
                this.out_eth.AutoFlush = true;
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// The setnewline.
        /// </summary>
        /// <param name="newlinestring">The newlinestring<see cref="string"/>.</param>
        public void setnewline(string newlinestring)
        {
            if (newlinestring == null)
            {
                throw new ArgumentNullException("newlinestring", "No newline string was supplied");
            }
            _newlinestring = newlinestring;
        }

        /// <summary>
        /// The send.
        /// </summary>
        /// <param name="_outputBuffer">The _outputBuffer<see cref="string"/>.</param>
        public void send(string _outputBuffer)
        {
            if (_outputBuffer == null)
            {
                ArgumentNullException nullex = new ArgumentNullException("_outputBuffer", "No string was passed to the send command");
                throw nullex;
            }
            try
            {
                // Bytes go straight to the NetworkStream, not through out_eth; as on the serial
                // side, no terminator is added.
                byte[] _sendBuffer = Encoding.UTF8.GetBytes(_outputBuffer);

                this.socketStream.Write(_sendBuffer, 0, _sendBuffer.Length);
                if (_debug)
                {
                    Console.WriteLine("send: " + _outputBuffer);
                }
            }
            catch (System.IO.IOException e)
            {
                //throw exception if port is not responding in that time
                throw new InvalidOperationException("Writing to the device failed!", e);
            }
            catch (System.ObjectDisposedException e)
            {
                // throw failure exception if connection is broken
                throw new ObjectDisposedException("Connection to reader broken", e);
            }
        }

        /// <summary>
        /// The read.
        /// </summary>
        /// <returns>The <see cref="string"/>.</returns>
        public string read()
        {
            string ReadString;
            int remaining;
            byte[] ReadData = new byte[1];

            StringBuilder ReadStringBuilder = new StringBuilder();
            ReadStringBuilder.Append(_remainsstring);

            while (!ReadStringBuilder.ToString().EndsWith(_newlinestring))
            {
                try
                {
                    // read one byte from stream
                    remaining = this.socketStream.Read(ReadData, 0, 1);

                    if (remaining == 1)
                    {
                        // Decoding single bytes breaks multi-byte UTF-8 characters, as in
                        // SerialDevice.
                        ReadStringBuilder.Append(Encoding.UTF8.GetString(ReadData));
                    }
                    else
                    {
                        throw new ObjectDisposedException("socketStream", "Connection closed by the remote device");
                    }
                }
                catch (IOException e)
                {
                    //throw timeout exception if port is not responding in that time
                    _remainsstring = ReadStringBuilder.ToString();
                    // Every IOException, whether a timeout or a reset connection, is reported as a
                    // timeout, and the partial reply is kept.
                    throw new TimeoutException("Reading from the port timed out", e);
                }
                catch (ObjectDisposedException e)
                {
                    // throw failure exception if connection is broken
                    _remainsstring = ReadStringBuilder.ToString();
                    throw new ObjectDisposedException("Connection to reader lost", e);
                }
            }

            _remainsstring = "";
            ReadString = ReadStringBuilder.ToString();
            if (_debug)
            {
                Console.WriteLine("read: " + ReadString.Trim());
            }
            // Unlike SerialDevice, the terminator is not cut off by length; Trim removes it only
            // when it is whitespace such as "\r".
            return ReadString.Trim();
        }

        /// <summary>
        /// The CloseConnection.
        /// </summary>
        public void CloseConnection()
        {
            // close streamwriter and reader
            this.in_eth.Close();
            try
            {
                // Closing the writer also closes the shared stream the reader has already closed;
                // any exception this throws is ignored.
                this.out_eth.Close();
            }
            catch
            { }
            // close the socket
            _Clientsocket.Close();
        }

        #endregion
    }
}
