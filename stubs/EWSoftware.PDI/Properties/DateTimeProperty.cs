// Stands in for EWSoftware PDI's date/time properties (DTSTART, DTEND, RECURRENCE-ID, EXDATE ...): Value is the text as written, Nothing when absent.
using System;

namespace EWSoftware.PDI.Properties
{
    public class DateTimeProperty
    {
        internal DateTimeProperty(IcsLine line, IcsComponent calendar)
        {
            if (IcsReader.Date(line, calendar, out DateTime value, out DateTime utc, out bool dateOnly))
            {
                Value = line.Value;
                DateTimeValue = value;
                UtcDateTime = utc;
                ValueIsDate = dateOnly;
            }
        }

        private DateTimeProperty() { }

        public string Value { get; private set; }
        public DateTime DateTimeValue { get; private set; }
        public DateTime UtcDateTime { get; private set; }
        public bool ValueIsDate { get; private set; }

        internal DateTimeProperty Plus(TimeSpan span)
        {
            return new DateTimeProperty { Value = Value, DateTimeValue = DateTimeValue + span, UtcDateTime = UtcDateTime + span, ValueIsDate = ValueIsDate };
        }
    }
}
