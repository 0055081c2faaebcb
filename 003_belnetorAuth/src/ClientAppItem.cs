namespace belnetor.Auth
{
    /// <summary>
    /// A client app that may ask for tokens: its id (the token audience), its signing secret
    /// (Base64Url) and a name.
    /// </summary>
    public class ClientAppItem
    {
        public string Id { get; set; }
        public string Secret { get; set; }
        public string Name { get; set; }
    }
}
