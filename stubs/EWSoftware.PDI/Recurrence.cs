// Stands in for EWSoftware PDI's Recurrence: the parts of an RRULE. RecurUntil is DateTime.MaxValue when the rule has no UNTIL.
using System;
using System.Collections.Generic;
using System.Linq;

namespace EWSoftware.PDI
{
    public class Recurrence
    {
        internal Recurrence(string rrule, IcsComponent calendar)
        {
            var rule = IcsReader.Rule(rrule);
            rule.TryGetValue("FREQ", out string freq);
            if (Enum.TryParse(freq ?? "", true, out RecurFrequency f)) Frequency = f;
            MaximumOccurrences = IcsReader.Numbers(rule, "COUNT").FirstOrDefault();
            Interval = IcsReader.Numbers(rule, "INTERVAL").DefaultIfEmpty(1).First();
            RecurUntil = DateTime.MaxValue;
            if (rule.TryGetValue("UNTIL", out string until) && IcsReader.Date(new IcsLine { Name = "UNTIL", Value = until }, calendar, out DateTime value, out DateTime _, out bool _))
                RecurUntil = value;
            ByDay = IcsReader.Days(rule).Select(d => new DayInstance(d.Key, d.Value)).ToList();
            ByMonthDay = IcsReader.Numbers(rule, "BYMONTHDAY");
            BySetPos = IcsReader.Numbers(rule, "BYSETPOS");
            ByMonth = IcsReader.Numbers(rule, "BYMONTH");
        }

        public RecurFrequency Frequency { get; set; }
        public int MaximumOccurrences { get; set; }
        public DateTime RecurUntil { get; set; }
        public int Interval { get; set; }
        /// <summary>
        /// ByDay and the other By lists are plain Lists here, while PDI's Recurrence exposes them
        /// as its own DayInstanceCollection and UniqueIntegerCollection types.
        /// </summary>
        public List<DayInstance> ByDay { get; }
        public List<int> ByMonthDay { get; }
        public List<int> BySetPos { get; }
        public List<int> ByMonth { get; }
    }
}
