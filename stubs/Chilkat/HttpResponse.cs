// Stands in for Chilkat's HttpResponse: status code and body text of a response Http received.
namespace Chilkat
{
    public class HttpResponse
    {
        public int StatusCode { get; internal set; }
        public string BodyStr { get; internal set; } = "";
    }
}
