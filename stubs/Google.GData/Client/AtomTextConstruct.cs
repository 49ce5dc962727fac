// Stands in for Google Data API's AtomTextConstruct (a retired Google service).
namespace Google.GData.Client
{
    public class AtomTextConstruct
    {
        public string Text { get; set; } = "";
    }
}
