// Stands in for Google Data API's EventQuery (a retired Google service).
using System;
using Google.GData.Client;

namespace Google.GData.Calendar
{
    public class EventQuery : FeedQuery
    {
        public EventQuery() { }
        public EventQuery(string baseUri) : base(baseUri) { }

        public DateTime StartTime { get; set; }
        public DateTime EndTime { get; set; }
        public bool SingleEvents { get; set; }
        public CalendarSortOrder SortOrder { get; set; }
    }
}
