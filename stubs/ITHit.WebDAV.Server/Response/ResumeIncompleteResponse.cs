// Stands in for ITHit's ResumeIncompleteResponse (WebDAV server engine): HTTP 308 Resume Incomplete.
namespace ITHit.WebDAV.Server.Response
{
    public class ResumeIncompleteResponse : WebDAVResponse
    {
        public ResumeIncompleteResponse() : base(308, "Resume Incomplete") { }
    }
}
