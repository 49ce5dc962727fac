// Stands in for DataDynamics ActiveReports' SectionType enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum SectionType
    {
        ReportHeader, ReportFooter, PageHeader, PageFooter, GroupHeader, GroupFooter, Detail
    }
}
