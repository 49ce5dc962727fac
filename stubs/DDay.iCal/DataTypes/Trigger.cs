// Stands in for DDay.iCal's Trigger: a relative trigger (Duration) or an absolute one (DateTime).
using System;

namespace DDay.iCal.DataTypes
{
    public class Trigger
    {
        internal Trigger(IcsLine line, IcsComponent calendar)
        {
            if (string.Equals(line.Param("VALUE"), "DATE-TIME", StringComparison.OrdinalIgnoreCase)) DateTime = iCalDateTime.From(line, calendar);
            else Duration = IcsReader.Duration(line.Value);
        }

        public TimeSpan? Duration { get; set; }
        public iCalDateTime DateTime { get; set; }
    }
}
