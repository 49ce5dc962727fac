// Stands in for Google Data API's AtomContent (a retired Google service).
namespace Google.GData.Client
{
    public class AtomContent
    {
        public string Content { get; set; } = "";
        public string AbsoluteUri { get; set; } = "";
    }
}
