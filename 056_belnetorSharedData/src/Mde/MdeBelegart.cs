namespace belnetor.Shared.Data
{
    /// <summary>
    /// A document type of the handheld app (abaMDEBelegarten).
    /// </summary>
    public class MdeBelegart
    {
        public string Kennzeichen { get; set; }
        public string Bezeichnung { get; set; }
        public string Beschreibung { get; set; }
    }
}
