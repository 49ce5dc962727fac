// Stands in for DataDynamics ActiveReports' SummaryRunning enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum SummaryRunning
    {
        None, Group, All
    }
}
