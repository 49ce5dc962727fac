// Stands in for DataDynamics ActiveReports' ReportHeader section (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public class ReportHeader : Section
    {
        public override SectionType Type { get { return SectionType.ReportHeader; } }
    }
}
