// Stands in for ActiveReports' Detail section (report renderer stand-in): printed once per row.
using GrapeCity.ActiveReports.Document.Section;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class Detail : Section
    {
        public override SectionType Type { get { return SectionType.Detail; } }
        public int ColumnCount { get; set; } = 1;
        public float ColumnSpacing { get; set; }
    }
}
