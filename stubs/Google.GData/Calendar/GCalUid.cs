// Stands in for Google Data API's GCalUid (a retired Google service): an event's iCalendar UID.
namespace Google.GData.Calendar
{
    public class GCalUid
    {
        public string Value { get; set; } = "";
    }
}
