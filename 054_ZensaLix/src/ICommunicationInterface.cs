namespace ZensaLix
{
    /// <summary>
    /// Defines the <see cref="ICommunicationInterface" />.
    /// </summary>
    internal interface ICommunicationInterface
    {
        #region Public Methods

        /// <summary>
        /// The Debug.
        /// </summary>
        /// <param name="value">The value<see cref="bool"/>.</param>
        void Debug(bool value);

        /// <summary>
        /// The send.
        /// </summary>
        /// <param name="_outputBuffer">The _outputBuffer<see cref="string"/>.</param>
        void send(string _outputBuffer);

        /// <summary>
        /// The read.
        /// </summary>
        /// <returns>The <see cref="string"/>.</returns>
        string read();

        /// <summary>
        /// The setnewline.
        /// </summary>
        /// <param name="newlinestring">The newlinestring<see cref="string"/>.</param>
        void setnewline(string newlinestring);

        /// <summary>
        /// The CloseConnection.
        /// </summary>
        void CloseConnection();

        #endregion
    }
}
