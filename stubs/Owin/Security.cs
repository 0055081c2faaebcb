// Stand-in for Katana's Microsoft.Owin.Security: authentication tickets, their properties, the
// data-format interface and the Base64Url text encoder.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Security.Claims;

namespace Microsoft.Owin.Security
{
    /// <summary>
    /// Tickets pair a claims identity with string properties, and issue and expiry times are kept
    /// as RFC 1123 text under fixed keys. ISecureDataFormat turns tickets into token text and back,
    /// and the Base64Url encoder gives the URL-safe unpadded form.
    /// </summary>
    public enum AuthenticationMode
    {
        Active,
        Passive
    }

    public class AuthenticationProperties
    {
        private const string IssuedUtcKey = ".issued";
        private const string ExpiresUtcKey = ".expires";

        public AuthenticationProperties() : this(null) { }

        public AuthenticationProperties(IDictionary<string, string> dictionary)
        {
            Dictionary = dictionary ?? new Dictionary<string, string>(StringComparer.Ordinal);
        }

        public IDictionary<string, string> Dictionary { get; private set; }

        public DateTimeOffset? IssuedUtc
        {
            get { return get(IssuedUtcKey); }
            set { set(IssuedUtcKey, value); }
        }

        public DateTimeOffset? ExpiresUtc
        {
            get { return get(ExpiresUtcKey); }
            set { set(ExpiresUtcKey, value); }
        }

        private DateTimeOffset? get(string key)
        {
            string value;
            DateTimeOffset d;
            if (Dictionary.TryGetValue(key, out value) && DateTimeOffset.TryParseExact(value, "r", CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, out d))
                return d;
            return null;
        }

        private void set(string key, DateTimeOffset? value)
        {
            if (value.HasValue) Dictionary[key] = value.Value.ToString("r", CultureInfo.InvariantCulture);
            else Dictionary.Remove(key);
        }
    }

    public class AuthenticationTicket
    {
        public AuthenticationTicket(ClaimsIdentity identity, AuthenticationProperties properties)
        {
            Identity = identity;
            Properties = properties ?? new AuthenticationProperties();
        }

        public ClaimsIdentity Identity { get; private set; }
        public AuthenticationProperties Properties { get; private set; }
    }

    public interface ISecureDataFormat<TData>
    {
        string Protect(TData data);
        TData Unprotect(string protectedText);
    }
}

namespace Microsoft.Owin.Security.DataHandler.Encoder
{
    public interface ITextEncoder
    {
        string Encode(byte[] data);
        byte[] Decode(string text);
    }

    public static class TextEncodings
    {
        public static ITextEncoder Base64Url { get; } = new Base64UrlTextEncoder();

        private class Base64UrlTextEncoder : ITextEncoder
        {
            public string Encode(byte[] data)
            {
                return Convert.ToBase64String(data).TrimEnd('=').Replace('+', '-').Replace('/', '_');
            }

            public byte[] Decode(string text)
            {
                var s = text.Replace('-', '+').Replace('_', '/');
                return Convert.FromBase64String(s + new string('=', (4 - s.Length % 4) % 4));
            }
        }
    }
}
