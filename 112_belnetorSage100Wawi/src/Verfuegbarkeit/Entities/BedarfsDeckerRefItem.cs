using System;
using belnetor.Sage100.Wawi.Verfuegbarkeit.DataAccess;
using Newtonsoft.Json;
using Sagede.OfficeLine.Engine;
using static belnetor.Sage100.Wawi.Verfuegbarkeit.Enums;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.Entities
{
    /// <summary>
    /// The demand coverer of a sales line (abaBedarfsDeckerRef). The mode is kept by its name
    /// (ModeName), so stored and serialized items read back the same mode.
    /// </summary>
    public class BedarfsDeckerRefItem
    {
        public string Uuid { get; set; }
        public int BelPosID { get; set; }
        public DateTime Liefertermin { get; set; }
        public DispositionBedarfsverursacher Bedarfsverursacher { get; set; }
        public string ModeName { get; set; }
        public decimal MengeBasis { get; set; }
        public int DispoStapelPosId { get; set; }
        public int FaBelId { get; set; }
        public int BelPosIdEinkauf { get; set; }
        public DateTime? DeckerTermin { get; set; }

        [JsonIgnore]
        public BedarfsdeckerModus Mode => (BedarfsdeckerModus)Enum.Parse(typeof(BedarfsdeckerModus), ModeName);

        public void SetMode(Mandant man, BedarfsdeckerModus mode)
        {
            ModeName = mode.ToString();
        }
    }
}
