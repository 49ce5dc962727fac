// Stands in for ITHit's LockedResponse (WebDAV server engine): HTTP 423 Locked.
namespace ITHit.WebDAV.Server.Response
{
    public class LockedResponse : WebDAVResponse
    {
        public LockedResponse() : base(423, "Locked") { }
    }
}
