namespace belnetor.Shared.Configuration
{
    /// <summary>
    /// One configuration value, addressed by tree, token and property.
    /// </summary>
    public class ConfigItem
    {
        public string Tree { get; set; }
        public string Token { get; set; }
        public string Property { get; set; }
        public string Value { get; set; }
    }
}
