// Stands in for DataDynamics ActiveReports' Detail section (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public class Detail : Section
    {
        public override SectionType Type { get { return SectionType.Detail; } }
        public float ColumnSpacing { get; set; }
        public int ColumnCount { get; set; } = 1;
    }
}
