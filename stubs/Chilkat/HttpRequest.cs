// Stands in for Chilkat's HttpRequest: the path, verb and form parameters of one request that Http sends.
using System.Collections.Generic;
using System.Linq;
using System.Net;

namespace Chilkat
{
    public class HttpRequest
    {
        private readonly List<KeyValuePair<string, string>> parameters = new List<KeyValuePair<string, string>>();

        public string Path { get; set; } = "/";
        public string HttpVerb { get; set; } = "GET";

        public void UsePost()
        {
            HttpVerb = "POST";
        }

        public void AddParam(string name, string value)
        {
            parameters.Add(new KeyValuePair<string, string>(name, value ?? ""));
        }

        /// <summary>The parameters URL-encoded as name=value pairs joined with &amp;.</summary>
        internal string EncodedParams()
        {
            return string.Join("&", parameters.Select(p => WebUtility.UrlEncode(p.Key) + "=" + WebUtility.UrlEncode(p.Value)));
        }
    }
}
