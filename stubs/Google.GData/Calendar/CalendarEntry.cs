// Stands in for Google Data API's CalendarEntry (a retired Google service).
using Google.GData.Client;

namespace Google.GData.Calendar
{
    public class CalendarEntry : AtomEntry
    {
    }
}
