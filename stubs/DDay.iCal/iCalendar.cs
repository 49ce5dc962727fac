// Stands in for DDay.iCal's iCalendar: loads iCalendar text into events (own small RFC 5545 reader; the served Ical.Net could not be restored here).
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DDay.iCal.Components;

namespace DDay.iCal
{
    public class iCalendar
    {
        private readonly List<Event> _events = new List<Event>();

        public List<Event> Events { get { return _events; } }

        /// <summary>Reads the first VCALENDAR in the text; malformed text throws FormatException.</summary>
        public static iCalendar LoadFromStream(TextReader reader)
        {
            var calendar = IcsReader.Read(reader).Components("VCALENDAR").First();
            var result = new iCalendar();
            foreach (var e in calendar.Components("VEVENT")) result._events.Add(new Event(e, calendar));
            return result;
        }
    }
}
