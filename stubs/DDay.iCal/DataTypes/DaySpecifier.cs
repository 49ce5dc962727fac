// Stands in for DDay.iCal's DaySpecifier: one BYDAY entry, e.g. 2MO is Num 2 on Monday.
using System;

namespace DDay.iCal.DataTypes
{
    public class DaySpecifier
    {
        public DaySpecifier(DayOfWeek day, int num) { DayOfWeek = day; Num = num; }
        public DayOfWeek DayOfWeek { get; set; }
        public int Num { get; set; }
    }
}
