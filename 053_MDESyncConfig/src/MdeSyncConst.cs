namespace MDESyncConfig
{
    /// <summary>
    /// Modes of the service address and of the SQL Server login.
    /// </summary>
    public static class MdeSyncConst
    {
        public enum ServiceIPAdressModi
        {
            UseLocalHost,
            UseIPAddress
        }

        public enum ServerAuthentifizierungsModi
        {
            WindowsAuthentifizierung,
            SqlServerAuthentifizierung
        }
    }
}
