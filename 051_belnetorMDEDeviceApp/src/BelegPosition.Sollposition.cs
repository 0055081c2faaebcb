namespace belnetor.MDE.Device.App
{
    public partial class BelegPosition
    {
        /// <summary>Position types a target (Soll) position is matched by.</summary>
        public static class Sollposition
        {
            public const Enumerations.PositionTyp Artikelnummer = Enumerations.PositionTyp.Artikel;
        }
    }
}
