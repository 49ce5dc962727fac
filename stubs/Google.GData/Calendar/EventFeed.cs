// Stands in for Google Data API's EventFeed (a retired Google service).
using System.Collections.Generic;
using Google.GData.Client;

namespace Google.GData.Calendar
{
    public class EventFeed
    {
        public List<AtomEntry> Entries { get; } = new List<AtomEntry>();
    }
}
