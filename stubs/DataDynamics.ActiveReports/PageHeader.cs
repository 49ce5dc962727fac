// Stands in for DataDynamics ActiveReports' PageHeader section (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public class PageHeader : Section
    {
        public override SectionType Type { get { return SectionType.PageHeader; } }
    }
}
