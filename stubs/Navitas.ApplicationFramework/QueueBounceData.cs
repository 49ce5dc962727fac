// Stands in for Navitas.ApplicationFramework's QueueBounceData: where a booking is queued to.
namespace Navitas.ApplicationFramework.Models.GDS.Queues
{
    public class QueueBounceData
    {
        public string SpecificReceivedFrom { get; set; }
        public string OfficeID { get; set; }
        public string QueueNumber { get; set; }
        public string Category { get; set; }
    }
}
