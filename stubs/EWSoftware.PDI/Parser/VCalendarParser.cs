// Stands in for EWSoftware PDI's VCalendarParser: parses iCalendar text into a VCalendar (own small RFC 5545 reader).
using System.IO;
using System.Linq;
using EWSoftware.PDI.Objects;

namespace EWSoftware.PDI.Parser
{
    public class VCalendarParser
    {
        /// <summary>Reads the first VCALENDAR in the text; malformed text throws FormatException.</summary>
        public static VCalendar ParseFromString(string calendarText)
        {
            var calendar = IcsReader.Read(new StringReader(calendarText ?? "")).Components("VCALENDAR").First();
            var result = new VCalendar();
            foreach (var e in calendar.Components("VEVENT")) result.Events.Add(new VEvent(e, calendar));
            return result;
        }
    }
}
