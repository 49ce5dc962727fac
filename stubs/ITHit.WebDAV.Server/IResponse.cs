// Stands in for ITHit's IResponse (WebDAV server engine): the HTTP response a method handler writes to.
using System.IO;

namespace ITHit.WebDAV.Server
{
    public interface IResponse
    {
        int StatusCode { get; set; }
        Stream OutputStream { get; }
    }
}
