// Stands in for ITHit's NoContentResponse (WebDAV server engine): HTTP 204 No Content.
namespace ITHit.WebDAV.Server.Response
{
    public class NoContentResponse : WebDAVResponse
    {
        public NoContentResponse() : base(204, "No Content") { }
    }
}
