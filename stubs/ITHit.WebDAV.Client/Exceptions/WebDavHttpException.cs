// Stands in for ITHit's WebDavHttpException (WebDAV client): the server answered with an HTTP error.
namespace ITHit.WebDAV.Client.Exceptions
{
    public class WebDavHttpException : WebDavException
    {
        public WebDavHttpException(string message, int status) : base(message) { Status = status; }
        public int Status { get; }
    }
}
