// Stands in for Navitas.ApplicationFramework's queue count response.
using System.Collections.Generic;

namespace Navitas.ApplicationFramework.Models.GDS.Queues
{
    public class QueueCountData
    {
        public List<QueueCategory> Categories { get; } = new List<QueueCategory>();
    }
}
