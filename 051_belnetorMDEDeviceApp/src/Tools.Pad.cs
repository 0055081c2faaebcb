namespace belnetor.MDE.Device.App
{
    public partial class Tools
    {
        /// <summary><paramref name="text"/> padded with blanks (or cut) to <paramref name="length"/> characters, for the fixed columns of the lists.</summary>
        public static string Pad(string text, int length)
        {
            if (text == null) text = string.Empty;
            return text.Length > length ? text.Substring(0, length) : text.PadRight(length);
        }
    }
}
