namespace belnetor.GeplanteAufgaben.Extensibility
{
    using System;

    /// <summary>
    /// Values come only from the constructor, since the properties have no setters.
    /// </summary>
    public sealed class TaskHandlerArtibute : Attribute
    {
        public string UserFriendlyName { get { return _userFriendlyName; } }
        private string _userFriendlyName;
        public bool Browsable { get { return _browseable; } }
        private bool _browseable;
        public string Description { get { return _description; } }
        private string _description;
        /// <summary>
        /// Arguments are stored unchecked, so null names or descriptions pass through.
        /// </summary>
        public TaskHandlerArtibute(bool browsable, string userFriendlyName, string description)
        {
            _browseable = browsable;
            _userFriendlyName = userFriendlyName;
            _description = description;
        }
    }
}
