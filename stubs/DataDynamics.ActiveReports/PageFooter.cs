// Stands in for DataDynamics ActiveReports' PageFooter section (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public class PageFooter : Section
    {
        public override SectionType Type { get { return SectionType.PageFooter; } }
    }
}
