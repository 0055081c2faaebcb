namespace belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs.Properties
{
    /// <summary>
    /// The strings of Resources.resx.
    /// </summary>
    internal class Resources
    {
        static System.Resources.ResourceManager resourceMan;

        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new System.Resources.ResourceManager("belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static string MessageProcessingApplicatorImport => ResourceManager.GetString("MessageProcessingApplicatorImport");
        internal static string ErrorInitArtikelOrEANNummerFailed => ResourceManager.GetString("ErrorInitArtikelOrEANNummerFailed");
        internal static string ErrorObjectInitFailed => ResourceManager.GetString("ErrorObjectInitFailed");
    }
}
