using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace belnetor.Shared.Tools
{
    public static class StringBase64Helper
    {
        /// <summary>
        /// Packs the parameters as "name=value&amp;…" (both escaped, values in the invariant culture)
        /// into URL-safe Base64 (RFC 4648 §5, no padding), so the result fits into one URL path segment.
        /// </summary>
        public static string ConvertParametersToBase64(Dictionary<string, object> parameters)
        {
            var text = string.Join("&", parameters.Select(p => Uri.EscapeDataString(p.Key) + "="
                + Uri.EscapeDataString(Convert.ToString(p.Value, CultureInfo.InvariantCulture) ?? "")));
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(text)).TrimEnd('=').Replace('+', '-').Replace('/', '_');
        }

        /// <summary>
        /// The parameters packed by ConvertParametersToBase64 (plain Base64 is read too); the values
        /// come back as strings. Names are compared case-sensitively.
        /// </summary>
        public static Dictionary<string, object> InitParametersFromBase64(string base64)
        {
            var s = base64.Replace('-', '+').Replace('_', '/');
            s = s.PadRight(s.Length + (4 - s.Length % 4) % 4, '=');
            var result = new Dictionary<string, object>();
            foreach (var pair in Encoding.UTF8.GetString(Convert.FromBase64String(s)).Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var i = pair.IndexOf('=');
                var name = Uri.UnescapeDataString(i < 0 ? pair : pair.Substring(0, i));
                result[name] = i < 0 ? "" : Uri.UnescapeDataString(pair.Substring(i + 1));
            }
            return result;
        }
    }
}
