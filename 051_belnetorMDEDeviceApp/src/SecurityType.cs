namespace belnetor.MDE.Device.App
{
    /// <summary>How the app signs in to the Publisher's SQL Server (setting PublisherSecurityMode: "0" / "1").</summary>
    public enum SecurityType
    {
        DBSecurity = 0,
        NTAuthentication = 1
    }
}
