// Stands in for DataDynamics ActiveReports' ReportFooter section (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public class ReportFooter : Section
    {
        public override SectionType Type { get { return SectionType.ReportFooter; } }
        public bool PrintAtBottom { get; set; }
    }
}
