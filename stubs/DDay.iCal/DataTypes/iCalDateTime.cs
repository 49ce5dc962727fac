// Stands in for DDay.iCal's iCalDateTime: a DATE or DATE-TIME value as written (Value), its date and its UTC time.
using System;

namespace DDay.iCal.DataTypes
{
    public class iCalDateTime
    {
        public DateTime Value { get; set; }
        public DateTime UTC { get; set; }
        public bool IsDateOnly { get; set; }
        public ContentLine ContentLine { get; set; }
        public DateTime Date { get { return Value.Date; } }

        internal static iCalDateTime From(IcsLine line, IcsComponent calendar)
        {
            if (!IcsReader.Date(line, calendar, out DateTime value, out DateTime utc, out bool dateOnly)) return null;
            return new iCalDateTime { Value = value, UTC = utc, IsDateOnly = dateOnly, ContentLine = new ContentLine(line.Name, line.Value) };
        }

        internal iCalDateTime Add(TimeSpan span)
        {
            return new iCalDateTime { Value = Value + span, UTC = UTC + span, IsDateOnly = IsDateOnly, ContentLine = ContentLine };
        }

        public override string ToString() { return Value.ToString(); }
    }
}
