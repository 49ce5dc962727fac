// Stands in for DDay.iCal's RecurrenceDates: the dates of one EXDATE or RDATE property.
using System.Collections.Generic;

namespace DDay.iCal.DataTypes
{
    public class RecurrenceDates
    {
        internal RecurrenceDates(IcsLine line, IcsComponent calendar)
        {
            foreach (string v in line.Value.Split(','))
            {
                var one = new IcsLine { Name = line.Name, Value = v };
                foreach (var p in line.Parameters) one.Parameters[p.Key] = p.Value;
                var start = iCalDateTime.From(one, calendar);
                if (start != null) Periods.Add(new Period(start));
            }
        }

        public List<Period> Periods { get; } = new List<Period>();
    }
}
