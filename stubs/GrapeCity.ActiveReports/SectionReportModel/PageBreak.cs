// Stands in for ActiveReports' PageBreak control (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class PageBreak : ARControl
    {
        public bool Enabled { get; set; } = true;
    }
}
