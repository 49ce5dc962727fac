// Stands in for ActiveReports' ReportFooter section (report renderer stand-in).
using GrapeCity.ActiveReports.Document.Section;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class ReportFooter : Section
    {
        public override SectionType Type { get { return SectionType.ReportFooter; } }
    }
}
