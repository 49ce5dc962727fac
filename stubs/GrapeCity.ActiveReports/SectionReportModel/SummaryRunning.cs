// Stands in for ActiveReports' SummaryRunning enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum SummaryRunning
    {
        None, Group, All
    }
}
