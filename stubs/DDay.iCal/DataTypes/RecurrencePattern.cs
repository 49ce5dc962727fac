// Stands in for DDay.iCal's RecurrencePattern: the parts of an RRULE.
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace DDay.iCal.DataTypes
{
    public class RecurrencePattern
    {
        internal RecurrencePattern(IcsLine line, IcsComponent calendar)
        {
            ContentLine = new ContentLine(line.Name, line.Value);
            var rule = IcsReader.Rule(line.Value);
            string freq;
            rule.TryGetValue("FREQ", out freq);
            switch ((freq ?? "").ToUpperInvariant())
            {
                case "SECONDLY": Frequency = FrequencyType.Secondly; break;
                case "MINUTELY": Frequency = FrequencyType.Minutely; break;
                case "HOURLY": Frequency = FrequencyType.Hourly; break;
                case "DAILY": Frequency = FrequencyType.Daily; break;
                case "WEEKLY": Frequency = FrequencyType.Weekly; break;
                case "MONTHLY": Frequency = FrequencyType.Monthly; break;
                case "YEARLY": Frequency = FrequencyType.Yearly; break;
            }
            // Only FREQ, COUNT, INTERVAL, UNTIL, BYDAY, BYMONTHDAY, BYSETPOS and BYMONTH are read,
            // whereas DDay.iCal's pattern also carries BYHOUR, BYMINUTE, BYSECOND, BYWEEKNO,
            // BYYEARDAY and WKST.
            Count = IcsReader.Numbers(rule, "COUNT").FirstOrDefault();
            Interval = IcsReader.Numbers(rule, "INTERVAL").DefaultIfEmpty(1).First();
            if (rule.TryGetValue("UNTIL", out string until)) Until = iCalDateTime.From(new IcsLine { Name = "UNTIL", Value = until }, calendar);
            ByDay = IcsReader.Days(rule).Select(d => new DaySpecifier(d.Value, d.Key)).ToList();
            ByMonthDay = IcsReader.Numbers(rule, "BYMONTHDAY");
            BySetPos = IcsReader.Numbers(rule, "BYSETPOS");
            ByMonth = IcsReader.Numbers(rule, "BYMONTH");
        }

        public ContentLine ContentLine { get; }
        public FrequencyType Frequency { get; set; }
        public int Count { get; set; }
        public int Interval { get; set; }
        public iCalDateTime Until { get; set; }
        public List<DaySpecifier> ByDay { get; }
        public List<int> ByMonthDay { get; }
        public List<int> BySetPos { get; }
        public List<int> ByMonth { get; }
    }
}
