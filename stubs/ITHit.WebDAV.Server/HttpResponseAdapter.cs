// Stands in for ITHit's response wrapper (WebDAV server engine): IResponse over the ASP.NET response.
using System.IO;
using System.Web;

namespace ITHit.WebDAV.Server
{
    internal sealed class HttpResponseAdapter : IResponse
    {
        internal HttpResponseAdapter(HttpResponse response) { Http = response; }

        internal HttpResponse Http { get; }

        public int StatusCode
        {
            get { return Http.StatusCode; }
            set { Http.StatusCode = value; }
        }

        public Stream OutputStream { get { return Http.OutputStream; } }
    }
}
