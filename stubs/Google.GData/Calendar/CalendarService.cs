// Stands in for Google Data API's CalendarService (a retired Google service): every query answers with an empty feed.
using Google.GData.Client;

namespace Google.GData.Calendar
{
    public class CalendarService : Service
    {
        public CalendarService(string applicationName) : base(applicationName) { }

        public EventFeed Query(EventQuery query) { return new EventFeed(); }
        public CalendarFeed Query(CalendarQuery query) { return new CalendarFeed(); }
    }
}
