// Stands in for ITHit's NotAllowedResponse (WebDAV server engine): HTTP 405 Method Not Allowed.
namespace ITHit.WebDAV.Server.Response
{
    public class NotAllowedResponse : WebDAVResponse
    {
        public NotAllowedResponse() : base(405, "Method Not Allowed") { }
    }
}
