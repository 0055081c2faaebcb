/*
 * Plain SMTP settings that SmtpConfigData reads and writes, one property per abaSmtpConfig column.
 */
namespace belnetor.Shared
{
    public class SmtpConfigItem
    {
        public string Host { get; set; }
        public int Port { get; set; }
        public string User { get; set; }
        public string Password { get; set; }
        public bool EnableSsl { get; set; }
        public string From { get; set; }
        public string To { get; set; }
    }
}
