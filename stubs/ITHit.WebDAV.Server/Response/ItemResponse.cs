// Stands in for ITHit's ItemResponse (WebDAV server engine): the outcome for one item inside a multistatus.
namespace ITHit.WebDAV.Server.Response
{
    public class ItemResponse
    {
        public ItemResponse(string href, WebDAVResponse response)
        {
            Href = href;
            Response = response;
        }

        public string Href { get; }
        public WebDAVResponse Response { get; }
    }
}
