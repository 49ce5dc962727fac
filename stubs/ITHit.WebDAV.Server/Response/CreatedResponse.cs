// Stands in for ITHit's CreatedResponse (WebDAV server engine): HTTP 201 Created.
namespace ITHit.WebDAV.Server.Response
{
    public class CreatedResponse : WebDAVResponse
    {
        public CreatedResponse() : base(201, "Created") { }
    }
}
