// Stands in for Google Data API's Recurrence (a retired Google service): the iCalendar recurrence text of an event.
namespace Google.GData.Extensions
{
    public class Recurrence
    {
        public string Value { get; set; } = "";
    }
}
