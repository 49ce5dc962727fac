// Stands in for ITHit's OkResponse (WebDAV server engine): HTTP 200 OK.
namespace ITHit.WebDAV.Server.Response
{
    public class OkResponse : WebDAVResponse
    {
        public OkResponse() : base(200, "OK") { }
    }
}
