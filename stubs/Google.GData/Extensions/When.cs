// Stands in for Google Data API's When (a retired Google service): an event's start and end.
using System;

namespace Google.GData.Extensions
{
    public class When
    {
        public When() { }
        public When(DateTime start, DateTime end, bool allDay) { StartTime = start; EndTime = end; AllDay = allDay; }

        public DateTime StartTime { get; set; }
        public DateTime EndTime { get; set; }
        public bool AllDay { get; set; }
    }
}
