// Stands in for ActiveReports' GroupHeader section (report renderer stand-in): printed when its DataField's value changes.
using GrapeCity.ActiveReports.Document.Section;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class GroupHeader : Section
    {
        public override SectionType Type { get { return SectionType.GroupHeader; } }
        public string DataField { get; set; } = "";
        public RepeatStyle RepeatStyle { get; set; }
        public GroupKeepTogether GroupKeepTogether { get; set; }
        public bool ColumnGroupKeepTogether { get; set; }
        public bool ColumnLayout { get; set; } = true;
        public bool UnderlayNext { get; set; }
    }
}
