using System.ComponentModel.DataAnnotations;

namespace belnetor.Auth
{
    /// <summary>
    /// A user account of a client app. The password is only sent in; lists leave it empty.
    /// </summary>
    public class AccountItem
    {
        public string ClientAppId { get; set; }

        [Required]
        public string UniqName { get; set; }

        public string Name { get; set; }

        [Required]
        public string Password { get; set; }
    }
}
