/*
 * Round-trips text through TrippleDESCSP: the encrypted text differs from the input and decrypts
 * back to it, while an empty string passes through both directions unchanged.
 */
using belnetor.Shared.Tools.Encryption;
using Xunit;

namespace Shared.Tests
{
    public class EncryptionTests
    {
        [Fact]
        public void Encrypt_then_decrypt_gives_the_text_back()
        {
            var secret = TrippleDESCSP.EncryptText("geheim123");
            Assert.NotEqual("geheim123", secret);
            Assert.Equal("geheim123", TrippleDESCSP.DecryptText(secret));
        }

        [Fact]
        public void Empty_text_stays_empty()
        {
            Assert.Equal("", TrippleDESCSP.EncryptText(""));
            Assert.Equal("", TrippleDESCSP.DecryptText(""));
        }
    }
}
