// Stands in for a queue on the GDS host: the record locators waiting in one office's queue and category.
using System.Collections.Generic;

namespace Navitas.ApplicationFramework.GDS
{
    public class HostQueue
    {
        public string OfficeID { get; set; }
        public string QueueNumber { get; set; }
        public string Category { get; set; } = "0";
        public List<string> RecordLocators { get; set; } = new List<string>();
    }
}
