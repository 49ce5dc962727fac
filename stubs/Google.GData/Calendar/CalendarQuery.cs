// Stands in for Google Data API's CalendarQuery (a retired Google service).
using Google.GData.Client;

namespace Google.GData.Calendar
{
    public class CalendarQuery : FeedQuery
    {
        public CalendarQuery() { }
        public CalendarQuery(string baseUri) : base(baseUri) { }
    }
}
