using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;

namespace belnetor.Sage100.Integration
{
    /// <summary>
    /// Licence check and licence dialog of an add-in application. The host holds the licences:
    /// both ask it, and what it refuses lands in the state info.
    /// </summary>
    public static class Security
    {
        public const int LIC_ERROR_NOT_LICENSED = 25000;

        /// <summary>True when the host holds a valid licence of the application.</summary>
        public static bool LicValid(Mandant mandant, short app, string appName, short revision, bool supportsClient, bool supportsLight, bool silent, ApplicationStateInfo info)
        {
            if (mandant.IsLicensed(appName))
                return true;
            info.AppendError(LIC_ERROR_NOT_LICENSED, string.Format("Für die Anwendung '{0}' (Revision {1}) liegt keine gültige Lizenz vor.", appName, revision));
            return false;
        }

        /// <summary>Opens the host's licence administration for the application.</summary>
        public static void LicenseEdit(Mandant mandant, short app, string appName, short revision, bool supportsClient, bool supportsLight, ApplicationStateInfo info)
        {
            mandant.EditLicense(appName, info);
        }
    }
}
