// Stands in for ITHit's WebDAVResponse (WebDAV server engine): the outcome of an item operation, as an HTTP status.
namespace ITHit.WebDAV.Server.Response
{
    public abstract class WebDAVResponse
    {
        protected WebDAVResponse(int statusCode, string description)
        {
            StatusCode = statusCode;
            Description = description;
        }

        public int StatusCode { get; }
        public string Description { get; }

        public virtual bool IsSuccess { get { return StatusCode >= 200 && StatusCode < 300; } }

        /// <summary>The status line used inside multistatus bodies.</summary>
        public string StatusLine { get { return "HTTP/1.1 " + StatusCode + " " + Description; } }
    }
}
