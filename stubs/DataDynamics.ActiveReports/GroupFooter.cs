// Stands in for DataDynamics ActiveReports' GroupFooter section (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public class GroupFooter : Section
    {
        public override SectionType Type { get { return SectionType.GroupFooter; } }
    }
}
