// Stands in for ITHit's PreconditionFailedResponse (WebDAV server engine): HTTP 412 Precondition Failed.
namespace ITHit.WebDAV.Server.Response
{
    public class PreconditionFailedResponse : WebDAVResponse
    {
        public PreconditionFailedResponse() : base(412, "Precondition Failed") { }
    }
}
