using System;

namespace belnetor.MDE.BelegeTools
{
    /// <summary>
    /// Thrown when the stored MDE configuration (e.g. a browser definition) is missing.
    /// </summary>
    public class InvalidConfigurationException : Exception
    {
        public InvalidConfigurationException(string message) : base(message)
        {
        }
    }
}
