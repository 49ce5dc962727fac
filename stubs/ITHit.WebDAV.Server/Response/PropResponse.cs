// Stands in for ITHit's PropResponse (WebDAV server engine): the outcome for one property of a PROPPATCH.
namespace ITHit.WebDAV.Server.Response
{
    public class PropResponse
    {
        public PropResponse(Property property, WebDAVResponse response)
        {
            Property = property;
            Response = response;
        }

        public Property Property { get; }
        public WebDAVResponse Response { get; }
    }
}
