using System;

namespace belnetor.Shared.Data
{
    /// <summary>
    /// A handheld (MDE) device as it registers itself in abaMDEGeraete at every login: one row per
    /// MachineID and AppName.
    /// </summary>
    public class MdeDevice
    {
        public string MachineID { get; set; }
        public string AppName { get; set; }
        public string AppVersion { get; set; }
        public string Bearbeiter { get; set; }
        public string Abonnement { get; set; }
        public DateTime? DatumLetzteAnmeldung { get; set; }
        public string IpAddress { get; set; }
    }
}
