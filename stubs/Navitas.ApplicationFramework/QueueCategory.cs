// Stands in for Navitas.ApplicationFramework's QueueCategory: the count of one queue category.
namespace Navitas.ApplicationFramework.Models.GDS.Queues
{
    public class QueueCategory
    {
        public string CategoryId { get; set; }
        public int NumInCategory { get; set; }
    }
}
