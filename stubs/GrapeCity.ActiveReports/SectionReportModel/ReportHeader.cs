// Stands in for ActiveReports' ReportHeader section (report renderer stand-in).
using GrapeCity.ActiveReports.Document.Section;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class ReportHeader : Section
    {
        public override SectionType Type { get { return SectionType.ReportHeader; } }
    }
}
