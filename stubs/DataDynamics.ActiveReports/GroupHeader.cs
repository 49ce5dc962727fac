// Stands in for DataDynamics ActiveReports' GroupHeader section (report renderer stand-in): starts a group when DataField changes.
namespace DataDynamics.ActiveReports
{
    public class GroupHeader : Section
    {
        public override SectionType Type { get { return SectionType.GroupHeader; } }
        public string DataField { get; set; } = "";
        public RepeatStyle RepeatStyle { get; set; }
        public NewPage NewPage { get; set; }
        public GroupKeepTogether GroupKeepTogether { get; set; }
    }
}
