using System;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;
using belnetor.Sage100.Wawi.RENROZO.Chargen.DCM;

namespace belnetor.Sage100.Wawi.RENROZO.Chargen
{
    /// <summary>
    /// A batch of an article (host table KHKChargen) with the data that add-ins load with it
    /// (ParameterBag, filled by the handlers of the list "belnetorChargeMainContainerLoad").
    /// </summary>
    public class ChargeMainContainer
    {
        public const string DcmListLoad = "belnetorChargeMainContainerLoad";

        public string Artikel { get; set; }
        public int AuspraegungID { get; set; }
        public string Charge { get; set; }
        public DateTime? Verfallsdatum { get; set; }
        public string Langtext { get; set; }
        public ParameterBag ParameterBag { get; } = new ParameterBag();

        /// <summary>
        /// Reads the batch and hands it to the load handlers; null when there is no such batch.
        /// Errors of the handlers are added to errors.
        /// </summary>
        public static ChargeMainContainer Load(Mandant man, string artikel, int auspraegungId, string charge, ApplicationStateInfo errors)
        {
            var cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(
                "select Langtext, Verfallsdatum from KHKChargen where Mandant = @Mandant and Artikel = @Artikel and AuspraegungID = @AuspraegungID and Charge = @Charge");
            cmd.AppendInParameter("Mandant", typeof(short), man.Id);
            cmd.AppendInParameter("Artikel", typeof(string), artikel);
            cmd.AppendInParameter("AuspraegungID", typeof(int), auspraegungId);
            cmd.AppendInParameter("Charge", typeof(string), charge);
            var ret = new ChargeMainContainer { Artikel = artikel, AuspraegungID = auspraegungId, Charge = charge };
            using (var r = cmd.ExecuteReader())
            {
                if (!r.Read()) return null;
                ret.Langtext = r.GetString("Langtext");
                var verfall = r.GetDateTime("Verfallsdatum");
                ret.Verfallsdatum = verfall == DateTime.MinValue ? (DateTime?)null : verfall;
            }
            var context = new DcmContextChargeMainContainer { Mandant = man, ChargeMainContainer = ret };
            context.ParameterBag.ObjectValues["Errors"] = errors;
            man.ExecuteDCM(DcmListLoad, context);
            return ret;
        }
    }
}
