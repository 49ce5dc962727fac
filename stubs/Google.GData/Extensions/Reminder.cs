// Stands in for Google Data API's Reminder (a retired Google service).
namespace Google.GData.Extensions
{
    public class Reminder
    {
        public int Minutes { get; set; }
    }
}
