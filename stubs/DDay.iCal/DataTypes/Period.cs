// Stands in for DDay.iCal's Period: a span that starts at StartTime.
namespace DDay.iCal.DataTypes
{
    public class Period
    {
        public Period(iCalDateTime start) { StartTime = start; }
        public iCalDateTime StartTime { get; set; }
    }
}
