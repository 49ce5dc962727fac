// Stands in for ITHit's NotFoundException (WebDAV client): the server answered 404.
namespace ITHit.WebDAV.Client.Exceptions
{
    public class NotFoundException : WebDavHttpException
    {
        public NotFoundException(string message) : base(message, 404) { }
    }
}
