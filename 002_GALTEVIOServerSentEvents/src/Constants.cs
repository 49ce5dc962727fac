/*
 * Holds the header names and values used to open a server-sent event stream, check the request's
 * Accept header and set an identity content encoding.
 */
namespace GALTEVIO.ServerSentEvents
{
    // http://www.w3.org/TR/2009/WD-eventsource-20090421/
    internal static class Constants
    {
        internal const string ACCEPT_HTTP_HEADER = "Accept";
        internal const string SSE_CONTENT_TYPE = "text/event-stream";
        internal const string CONTENT_ENCODING_HEADER = "Content-Encoding";
        internal const string IDENTITY_CONTENT_ENCODING = "identity";
        internal const string LAST_EVENT_ID_HTTP_HEADER = "Last-Event-ID";
    }
}
