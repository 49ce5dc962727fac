// Stands in for ITHit's NotImplementedResponse (WebDAV server engine): HTTP 501 Not Implemented.
namespace ITHit.WebDAV.Server.Response
{
    public class NotImplementedResponse : WebDAVResponse
    {
        public NotImplementedResponse() : base(501, "Not Implemented") { }
    }
}
