// Part of the EWSoftware PDI stand-in: one iCalendar component (VCALENDAR, VEVENT, VALARM ...) with its content lines and nested components.
using System;
using System.Collections.Generic;
using System.Linq;

namespace EWSoftware.PDI
{
    internal class IcsComponent
    {
        internal string Name = "";
        internal readonly List<IcsLine> Lines = new List<IcsLine>();
        internal readonly List<IcsComponent> Children = new List<IcsComponent>();

        internal IcsLine Line(string name) { return Lines.FirstOrDefault(l => l.Name == name); }
        internal IEnumerable<IcsLine> All(string name) { return Lines.Where(l => l.Name == name); }
        internal IEnumerable<IcsComponent> Components(string name) { return Children.Where(c => c.Name == name); }
    }
}
