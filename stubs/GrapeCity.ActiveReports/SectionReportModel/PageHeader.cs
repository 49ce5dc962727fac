// Stands in for ActiveReports' PageHeader section (report renderer stand-in).
using GrapeCity.ActiveReports.Document.Section;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class PageHeader : Section
    {
        public override SectionType Type { get { return SectionType.PageHeader; } }
    }
}
