// Stands in for Google Data API's CalendarSortOrder enumeration (a retired Google service).
namespace Google.GData.Calendar
{
    public enum CalendarSortOrder
    {
        ascending, descending
    }
}
