// Stands in for ActiveReports' GroupKeepTogether enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum GroupKeepTogether
    {
        None, FirstDetail, All
    }
}
