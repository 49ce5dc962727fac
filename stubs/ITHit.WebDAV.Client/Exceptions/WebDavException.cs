// Stands in for ITHit's WebDavException (WebDAV client).
using System;

namespace ITHit.WebDAV.Client.Exceptions
{
    public class WebDavException : Exception
    {
        public WebDavException(string message) : base(message) { }
    }
}
