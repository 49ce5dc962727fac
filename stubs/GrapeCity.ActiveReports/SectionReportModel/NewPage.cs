// Stands in for ActiveReports' NewPage enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum NewPage
    {
        None, Before, After, BeforeAfter
    }
}
