using System;
using System.Net;
using System.Net.Sockets;
using System.IO;
using System.Text;


namespace UHFdevices
{
    /// <summary>
    /// implements the communication interface using TCP sockets
    /// </summary>
    internal class IPBasedDevice : ICommunicationInterface
    {
        #region private fields

        /// <summary>a stream reader</summary>
        private System.IO.StreamReader  in_eth;
        /// <summary>a stream writer</summary>
        private System.IO.StreamWriter out_eth;
        /// <summary>the TCP socket we use for comunication</summary>
        private System.Net.Sockets.Socket _Clientsocket;
        /// <summary>the network stream of the socket</summary>
        private System.Net.Sockets.NetworkStream socketStream;
        /// <summary>the newline string we send to the device after our command (and expect after the response)</summary>
        private static string _newlinestring = "\r";
        /// <summary>
        /// Kept per instance, unlike the newline string, so a leftover partial reply is continued
        /// only by the next read on the same connection.
        /// </summary>
        private string _remainsstring = "";

        #endregion

        #region public methods

        /// <summary>
        /// Class constructor for TCP/IP based communications
        /// </summary>
        /// <param name="address">the devices IP address (e.g. 203.0.113.2)</param>
        /// <param name="TCPPort">the TCP port of the device (maybe 8080 or 23)</param>
        public IPBasedDevice( string address, int TCPPort)
        {
            if (address == null)
            {
                // hmm...calling us with a null address?? we should better tell about this first
                ArgumentNullException edata = new ArgumentNullException("address", "Setting up IPBased connection to the device failed - no IP address given!");
                throw edata;
            }

            IPAddress _IPAdresse;
            if (!(IPAddress.TryParse(address, out _IPAdresse)))
            {
                // somehow we didn't find a suitable IP address
                ArgumentException edata = new ArgumentException("Setting up IPBased connection to the device failed (wrong IP address / TCP port given?)!");
                throw edata;
            }

            // 1-65535 are possible
            if (TCPPort < 1 || TCPPort > 65535) throw new ArgumentOutOfRangeException("TCPPort", "The TCP Port number has to be between 1 and 65535!");

            // The address must be a literal IP; host names fail TryParse above and are rejected.
            IPEndPoint _serverInfo = new IPEndPoint(_IPAdresse, TCPPort);

            _Clientsocket = new System.Net.Sockets.Socket(_serverInfo.AddressFamily, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp);

            // now try to connect the socket using the given IP address and TCP port
            try
            {
                _Clientsocket.Connect(_serverInfo);
            }
            catch (Exception exc)
            {
                // something went wrong!
                throw new System.InvalidOperationException("Connecting to the remote device failed!", exc);
            }

            // set up in and out socket streams and a reader / writer for communicating with the device
            if (_Clientsocket.Connected)
            {
                socketStream = new NetworkStream(_Clientsocket);
                // Reads block at most 2 s; a timeout surfaces as an IOException, which read()
                // reports as a TimeoutException.
                socketStream.ReadTimeout = 2000;
                in_eth = new StreamReader(socketStream);
                out_eth = new StreamWriter(socketStream);
                // The reader and writer wrap the same stream; send and read use socketStream
                // directly, so these are touched only by the buffer and close methods.
                out_eth.AutoFlush = true;
            }

        }


        /// <summary>
        /// discards the in buffer (clears it)
        /// </summary>
        public void discardInBuffer()
        {
            // empty our inbuffer
            in_eth.DiscardBufferedData();
        }

        /// <summary>
        /// discards the out buffer (clears it)
        /// </summary>
        public void discardOutBuffer()
        {
            // A flush sends pending data rather than dropping it, unlike the serial version's
            // discard.
            out_eth.Flush();
        }

        /// <summary>
        /// Sets the newline string that is used for terminating a command and recognizing the end of the response
        /// </summary>
        /// <param name="newlinestring">the string to be used for (e.g. "\r")</param>
        public void setnewline(string newlinestring)
        {
            if (newlinestring == null)
            {
                throw new ArgumentNullException("newlinestring", "No newline string was supplied");
            }
            _newlinestring = newlinestring;
        }

        /// <summary>
        /// sends a command to the TCP/IP based devices
        /// </summary>
        /// <param name="_outputBuffer">the command to be sent</param>
        public void send(string _outputBuffer)
        {
            if (_outputBuffer == null)
            {
                ArgumentNullException edata = new ArgumentNullException("_outputBuffer", "No string was passed to the send command");
                throw edata;
            }

            try
            {
                // The terminator is appended here, so callers pass the bare command.
                Byte[] _outputByteArray = System.Text.Encoding.UTF8.GetBytes(_outputBuffer + _newlinestring);
                socketStream.Write(_outputByteArray, 0, _outputByteArray.Length);
            }
            catch (System.IO.IOException exc)
            {
                throw new System.InvalidOperationException("Writing to the device failed!", exc);
            }
            catch (ObjectDisposedException exc2)
            {
                throw new System.ObjectDisposedException("Connection to reader broken", exc2);
            }

        }

        /// <summary>
        /// reads a response to a command from the TCP/IP based devices
        /// </summary>
        public string read()
        {
            string _inputbuffer;
            int _readBytes = 0;
            Byte[] _inputByte = new Byte[1];
            StringBuilder _inputstring = new StringBuilder(_remainsstring);

            while (!_inputstring.ToString().EndsWith(_newlinestring))
            {
                try
                {
                    // NOTE: With TCP/IP based communication, we have to wait for all chars of the answer. 
                    // One response can be split into multiple TCP/IP packets, which are transmitted over the network
                    // and can be received in multiple "pull" events!!! Therefore we cannot simply use the 
                    // .DataAvailable property of the StreamReader class to decide if all data is already available, but
                    // we need to read(!) every incoming character and decide if the whole message is there.

                    // the Read method is blocking, so our read command has to take it into account, that it might hang until the next 
                    // character is received

                    // so, try to read incoming bytes into our buffer
                    _readBytes = socketStream.Read(_inputByte, 0, 1);

                    // Read returns 0 when the peer has closed the connection; this is reported
                    // as a lost connection.
                    if ( _readBytes == 1 ) // we got a character
                    {
                        _inputstring.Append(Encoding.UTF8.GetString(_inputByte));
                    }
                    else
                    {
                        throw new ObjectDisposedException("socketStream", "The device closed the connection");
                    }
                }
                catch (System.IO.IOException exc)
                {                    
                    // Partial text is kept so the next read call resumes this reply.
                    _remainsstring = _inputstring.ToString();
                    
                    // probably the reader just did not react, throw exception
                    throw new System.TimeoutException("Reading from the port timed out", exc);
                }
                catch (ObjectDisposedException exc2)
                {                    
                    _remainsstring = _inputstring.ToString();
                    
                    // this can happen if the connection to the device is suddenly lost
                    throw new ObjectDisposedException("Connection to reader lost", exc2);
                }
            }
            
            // Cleared only after a full line; Trim below also removes the terminator when it is
            // whitespace such as "\r".
            _remainsstring = "";
            _inputbuffer = _inputstring.ToString();
            // remove whitespace / newline chars at begin and end of string
            return _inputbuffer.Trim();
        }

        /// <summary>
        /// close the socket
        /// </summary>
        public void CloseConnection()
        {
            // close network connection
            in_eth.Close();
            // The writer shares the stream the reader just closed, so closing it may throw; that
            // error is ignored.
            try
            {
                out_eth.Close();
            }
            catch
            {
                // ignore errors, the stream was probably already cloesed
            }
            _Clientsocket.Close();
        }

        #endregion
    }
}
