// Stands in for ITHit's Request (WebDAV server engine): the headers, body and lock tokens of the current WebDAV request.
using System;
using System.Collections.Specialized;
using System.IO;
using System.Text.RegularExpressions;
using System.Web;

namespace ITHit.WebDAV.Server
{
    public class Request
    {
        private readonly HttpRequest _http;

        internal Request(HttpRequest http) { _http = http; }

        public NameValueCollection Headers { get { return _http.Headers; } }

        /// <summary>The request body, from its start on every read, so a handler and the engine can both read it.</summary>
        public Stream InputStream
        {
            get
            {
                Stream s = _http.InputStream;
                if (s.CanSeek) s.Position = 0;
                return s;
            }
        }

        /// <summary>Lock tokens the client sent in the If and Lock-Token headers, without "&lt;opaquelocktoken:...&gt;".</summary>
        public StringCollection ClientLockTokens
        {
            get
            {
                var tokens = new StringCollection();
                string header = (_http.Headers["If"] ?? "") + " " + (_http.Headers["Lock-Token"] ?? "");
                foreach (Match m in Regex.Matches(header, "<([^>]*)>"))
                {
                    string token = Engine.BareToken(m.Groups[1].Value);
                    if (token.Length > 0 && !token.StartsWith("http", StringComparison.OrdinalIgnoreCase) && !tokens.Contains(token))
                        tokens.Add(token);
                }
                return tokens;
            }
        }

        internal string HttpMethod { get { return _http.HttpMethod.ToUpperInvariant(); } }
        internal string ContentType { get { return _http.ContentType; } }
        internal long ContentLength { get { return _http.ContentLength; } }
        internal string Depth { get { return (_http.Headers["Depth"] ?? "infinity").Trim().ToLowerInvariant(); } }
        internal bool Overwrite { get { return (_http.Headers["Overwrite"] ?? "T").Trim().ToUpperInvariant() != "F"; } }
    }
}
