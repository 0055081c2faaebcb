using System;

namespace belnetor.Sage100.Integration
{
    /// <summary>
    /// The ERP company (Mandant) of a connection could not be opened.
    /// </summary>
    public class MandantInstantinateException : Exception
    {
        public MandantInstantinateException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
