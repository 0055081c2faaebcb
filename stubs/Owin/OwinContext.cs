// Stand-in for Katana's Microsoft.Owin request/response abstractions (IOwinContext, PathString,
// OwinMiddleware): only the members the app server calls.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Security.Principal;
using System.Text;
using System.Threading.Tasks;
using System.Web;

namespace Microsoft.Owin
{
    /// <summary>
    /// Request, response and context types carry one HTTP exchange through the middleware: the host
    /// fills an OwinRequest, each middleware reads it and writes an OwinResponse, and the host then
    /// sends that response.
    /// </summary>
    public struct PathString
    {
        public PathString(string value)
        {
            if (!string.IsNullOrEmpty(value) && value[0] != '/')
                throw new ArgumentException("The path in 'value' must start with '/'.", "value");
            Value = value;
        }

        public string Value { get; private set; }
        public bool HasValue { get { return !string.IsNullOrEmpty(Value); } }

        public bool StartsWithSegments(PathString other, out PathString remaining)
        {
            var value = Value ?? "";
            var start = other.Value ?? "";
            if (value.StartsWith(start, StringComparison.OrdinalIgnoreCase) && (value.Length == start.Length || value[start.Length] == '/'))
            {
                remaining = new PathString(value.Substring(start.Length));
                return true;
            }
            remaining = new PathString("");
            return false;
        }

        public PathString Add(PathString other) { return new PathString((Value ?? "") + other.Value); }
        public override string ToString() { return Value ?? ""; }
    }

    public class HeaderDictionary : Dictionary<string, string[]>
    {
        public HeaderDictionary() : base(StringComparer.OrdinalIgnoreCase) { }
        public string Get(string key) { string[] v; return TryGetValue(key, out v) ? string.Join(",", v) : null; }
        public void Set(string key, string value) { this[key] = new[] { value }; }
        public void Append(string key, string value) { string[] v; this[key] = TryGetValue(key, out v) ? v.Concat(new[] { value }).ToArray() : new[] { value }; }
    }

    public class ReadableStringCollection
    {
        private readonly NameValueCollection _values;
        public ReadableStringCollection(NameValueCollection values) { _values = values; }
        public string Get(string key) { return _values[key]; }
        public IList<string> GetValues(string key) { return _values.GetValues(key); }
    }

    public interface IOwinRequest
    {
        string Method { get; set; }
        string Scheme { get; set; }
        PathString PathBase { get; set; }
        PathString Path { get; set; }
        string QueryString { get; set; }
        ReadableStringCollection Query { get; }
        Uri Uri { get; }
        HeaderDictionary Headers { get; }
        Stream Body { get; set; }
        string ContentType { get; }
        bool IsLocal { get; }
        IPrincipal User { get; set; }
        Task<ReadableStringCollection> ReadFormAsync();
    }

    public interface IOwinResponse
    {
        int StatusCode { get; set; }
        string ReasonPhrase { get; set; }
        HeaderDictionary Headers { get; }
        Stream Body { get; set; }
        string ContentType { get; set; }
        Task WriteAsync(string text);
    }

    public interface IOwinContext
    {
        IOwinRequest Request { get; }
        IOwinResponse Response { get; }
        IDictionary<string, object> Environment { get; }
        T Get<T>(string key);
        IOwinContext Set<T>(string key, T value);
    }

    public class OwinRequest : IOwinRequest
    {
        private ReadableStringCollection _form;

        public string Method { get; set; }
        public string Scheme { get; set; }
        public string Host { get; set; }
        public PathString PathBase { get; set; }
        public PathString Path { get; set; }
        public string QueryString { get; set; }
        public ReadableStringCollection Query { get { return new ReadableStringCollection(HttpUtility.ParseQueryString(QueryString ?? "")); } }
        public Uri Uri { get { return new Uri(Scheme + "://" + Host + PathBase.Value + EscapePath(Path.Value) + (string.IsNullOrEmpty(QueryString) ? "" : "?" + QueryString)); } }
        public HeaderDictionary Headers { get; } = new HeaderDictionary();
        public Stream Body { get; set; } = Stream.Null;
        public string ContentType { get { return Headers.Get("Content-Type"); } }
        public bool IsLocal { get; set; }
        public IPrincipal User { get; set; }

        public async Task<ReadableStringCollection> ReadFormAsync()
        {
            if (_form == null)
            {
                var text = await new StreamReader(Body, Encoding.UTF8).ReadToEndAsync();
                _form = new ReadableStringCollection(HttpUtility.ParseQueryString(text));
            }
            return _form;
        }

        private static string EscapePath(string path)
        {
            return string.Join("/", (path ?? "").Split('/').Select(Uri.EscapeDataString));
        }
    }

    public class OwinResponse : IOwinResponse
    {
        public int StatusCode { get; set; } = 200;
        public string ReasonPhrase { get; set; }
        public HeaderDictionary Headers { get; } = new HeaderDictionary();
        /// <summary>
        /// Katana writes response bodies through to the host's stream; this stub buffers them in a
        /// MemoryStream, which the host copies out after the pipeline ends.
        /// </summary>
        public Stream Body { get; set; } = new MemoryStream();
        public string ContentType { get { return Headers.Get("Content-Type"); } set { Headers.Set("Content-Type", value); } }

        public Task WriteAsync(string text)
        {
            var bytes = Encoding.UTF8.GetBytes(text);
            return Body.WriteAsync(bytes, 0, bytes.Length);
        }
    }

    public class OwinContext : IOwinContext
    {
        public OwinContext(OwinRequest request, OwinResponse response)
        {
            Request = request;
            Response = response;
        }

        public IOwinRequest Request { get; private set; }
        public IOwinResponse Response { get; private set; }
        /// <summary>
        /// Unlike Katana, where the context wraps the OWIN environment dictionary that holds the
        /// request and response under owin.* keys, this dictionary starts empty and is separate
        /// from Request and Response; it holds only what Set stores.
        /// </summary>
        public IDictionary<string, object> Environment { get; } = new Dictionary<string, object>();

        public T Get<T>(string key) { object v; return Environment.TryGetValue(key, out v) ? (T)v : default(T); }
        public IOwinContext Set<T>(string key, T value) { Environment[key] = value; return this; }
    }

    /// <summary>
    /// Base of class-style middleware: Invoke handles the request and may call Next.
    /// </summary>
    public abstract class OwinMiddleware
    {
        protected OwinMiddleware(OwinMiddleware next) { Next = next; }
        protected OwinMiddleware Next { get; set; }
        public abstract Task Invoke(IOwinContext context);
    }
}
