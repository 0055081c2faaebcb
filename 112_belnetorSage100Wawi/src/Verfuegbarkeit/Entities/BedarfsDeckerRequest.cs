using static belnetor.Sage100.Wawi.Verfuegbarkeit.Enums;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.Entities
{
    /// <summary>
    /// The request for a demand coverer kept with a sales line (its ParameterBag); RefItem is set
    /// once the coverer is made.
    /// </summary>
    public class BedarfsDeckerRequest
    {
        public BedarfsdeckerModus Mode { get; set; }
        public BedarfsDeckerRefItem RefItem { get; set; }
    }
}
