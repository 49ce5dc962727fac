// Stands in for ITHit's ConflictResponse (WebDAV server engine): HTTP 409 Conflict.
namespace ITHit.WebDAV.Server.Response
{
    public class ConflictResponse : WebDAVResponse
    {
        public ConflictResponse() : base(409, "Conflict") { }
    }
}
