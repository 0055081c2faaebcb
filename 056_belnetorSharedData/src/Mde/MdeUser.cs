namespace belnetor.Shared.Data
{
    /// <summary>
    /// A login of the handheld app (abaMdeUser); the password is not read.
    /// </summary>
    public class MdeUser
    {
        public string UserName { get; set; }
        public string Description { get; set; }
    }
}
