namespace ZensaLix
{
    using System;

    /// <summary>
    /// Defines the <see cref="RfidTag" />.
    /// </summary>
    public class RfidTag
    {
        #region Fields

        /// <summary>
        /// Set once in the constructor from local time and only exposed read-only.
        /// </summary>
        internal DateTime _TimeCreated;

        internal string _TagID;

        internal TagType _Type;

        internal byte _AFI;

        // constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="RfidTag"/> class.
        /// </summary>
        /// <param name="typePassed">The typePassed <see cref="TagType"/>.</param>
        public RfidTag(TagType typePassed)
        {
            this._Type = typePassed;
            this._TimeCreated = DateTime.Now;
            // Starts empty, not null, so TagId can be read before any ID is assigned.
            this._TagID = "";
        }

        #endregion

        #region Properties

        /// <summary>
        /// The Date and Time when the object was created.
        /// </summary>
        public DateTime TimeCreated => _TimeCreated;

        /// <summary>
        /// Gets or sets the TagId.
        /// </summary>
        public string TagId { get => _TagID; set => _TagID = value; }

        /// <summary>
        /// The Tag Type as defined by TagType.
        /// </summary>
        public TagType Type => _Type;

        /// <summary>
        /// Gets or sets the Afi.
        /// </summary>
        public byte Afi { get => _AFI; set => _AFI = value; }

        #endregion
    }
}
