/*
 * Adds a constructor that sets the attribute's browsable flag, display name and description.
 */
namespace belnetor.GeplanteAufgaben.Extensibility
{
    using System;

    public sealed partial class TaskHandlerArtibute : Attribute
    {
        /// <summary>
        /// Read-only; it reports the value stored in Queryable, so both always agree.
        /// </summary>
        public bool Browsable { get { return Queryable; } }
        public TaskHandlerArtibute(bool browsable, string userFriendlyName, string description)
        {
            // Browsable has no setter, so the constructor stores the flag through Queryable.
            Queryable = browsable;
            UserFriendlyName = userFriendlyName;
            Description = description;
        }
    }
}
