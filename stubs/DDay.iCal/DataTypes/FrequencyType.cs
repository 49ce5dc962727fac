// Stands in for DDay.iCal's FrequencyType enumeration (RRULE FREQ).
namespace DDay.iCal.DataTypes
{
    public enum FrequencyType
    {
        None, Secondly, Minutely, Hourly, Daily, Weekly, Monthly, Yearly
    }
}
