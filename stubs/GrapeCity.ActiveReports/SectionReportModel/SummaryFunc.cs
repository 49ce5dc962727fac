// Stands in for ActiveReports' SummaryFunc enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum SummaryFunc
    {
        Sum, Avg, Count, Min, Max
    }
}
