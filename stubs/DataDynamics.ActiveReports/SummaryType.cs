// Stands in for DataDynamics ActiveReports' SummaryType enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum SummaryType
    {
        None, GrandTotal, SubTotal, PageCount, PageTotal
    }
}
