// Stands in for DataDynamics ActiveReports' Margins (report renderer stand-in); values are in inches.
namespace DataDynamics.ActiveReports
{
    public class Margins
    {
        public float Left { get; set; } = 1f;
        public float Right { get; set; } = 1f;
        public float Top { get; set; } = 1f;
        public float Bottom { get; set; } = 1f;
    }
}
