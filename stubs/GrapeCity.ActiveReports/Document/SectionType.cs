// Stands in for ActiveReports' SectionType enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.Document.Section
{
    public enum SectionType
    {
        ReportHeader, ReportFooter, PageHeader, PageFooter, GroupHeader, GroupFooter, Detail
    }
}
