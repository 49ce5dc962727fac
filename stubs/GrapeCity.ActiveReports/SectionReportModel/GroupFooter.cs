// Stands in for ActiveReports' GroupFooter section (report renderer stand-in).
using GrapeCity.ActiveReports.Document.Section;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class GroupFooter : Section
    {
        public override SectionType Type { get { return SectionType.GroupFooter; } }
    }
}
