// Stands in for ActiveReports' PageFooter section (report renderer stand-in).
using GrapeCity.ActiveReports.Document.Section;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class PageFooter : Section
    {
        public override SectionType Type { get { return SectionType.PageFooter; } }
    }
}
