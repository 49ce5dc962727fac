// Stands in for EWSoftware PDI's TriggerProperty: a relative trigger is resolved against the event start (or end, RELATED=END) into UtcDateTime.
using System;

namespace EWSoftware.PDI.Properties
{
    public class TriggerProperty
    {
        internal TriggerProperty(IcsLine line, IcsComponent calendar, DateTimeProperty start, DateTimeProperty end)
        {
            if (line == null) return;
            Value = line.Value;
            if (string.Equals(line.Param("VALUE"), "DATE-TIME", StringComparison.OrdinalIgnoreCase))
            {
                if (IcsReader.Date(line, calendar, out DateTime _, out DateTime utc, out bool _)) UtcDateTime = utc;
                return;
            }
            DurationValue = IcsReader.Duration(line.Value) ?? TimeSpan.Zero;
            var anchor = string.Equals(line.Param("RELATED"), "END", StringComparison.OrdinalIgnoreCase) ? end : start;
            UtcDateTime = anchor.UtcDateTime + DurationValue;
        }

        public string Value { get; private set; }
        public TimeSpan DurationValue { get; private set; }
        public DateTime UtcDateTime { get; private set; }
    }
}
