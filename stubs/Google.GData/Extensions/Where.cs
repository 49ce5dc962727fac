// Stands in for Google Data API's Where (a retired Google service): an event's place.
namespace Google.GData.Extensions
{
    public class Where
    {
        public string ValueString { get; set; } = "";
        public string Label { get; set; } = "";
    }
}
