// Stands in for Google Data API's OriginalEvent (a retired Google service): links an exception to its series.
namespace Google.GData.Extensions
{
    public class OriginalEvent
    {
        public string IdOriginal { get; set; } = "";
        public string Href { get; set; } = "";
        public When OriginalStartTime { get; set; }
    }
}
