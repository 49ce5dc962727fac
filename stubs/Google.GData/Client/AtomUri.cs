// Stands in for Google Data API's AtomUri (a retired Google service).
namespace Google.GData.Client
{
    public class AtomUri
    {
        public AtomUri(string content) { Content = content; }
        public string Content { get; set; }
        public override string ToString() { return Content; }
    }
}
