// Stands in for Google Data API's CalendarFeed (a retired Google service).
using System.Collections.Generic;
using Google.GData.Client;

namespace Google.GData.Calendar
{
    public class CalendarFeed
    {
        public List<AtomEntry> Entries { get; } = new List<AtomEntry>();
    }
}
