// Stands in for EWSoftware PDI's RecurFrequency enumeration (RRULE FREQ).
namespace EWSoftware.PDI
{
    public enum RecurFrequency
    {
        Undefined, Yearly, Monthly, Weekly, Daily, Hourly, Minutely, Secondly
    }
}
