// Stands in for EWSoftware PDI's VCalendar: the events of a calendar.
using System.Collections.Generic;

namespace EWSoftware.PDI.Objects
{
    public class VCalendar
    {
        public List<VEvent> Events { get; } = new List<VEvent>();
    }
}
