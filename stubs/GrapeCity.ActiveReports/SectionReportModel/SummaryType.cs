// Stands in for ActiveReports' SummaryType enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum SummaryType
    {
        None, SubTotal, GrandTotal, PageTotal, PageCount, Subtotal = SubTotal
    }
}
