namespace belnetor.MDE.Device.App
{
    public static class StringExtensions
    {
        /// <summary>Text <paramref name="id"/> of the resource (e.g. "*".String(108)); see Strings.String.</summary>
        public static Structurs.MdeString String(this string resource, int id)
        {
            return Strings.String(resource, id);
        }
    }
}
