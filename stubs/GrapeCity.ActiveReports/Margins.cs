// Stands in for ActiveReports' page Margins (report renderer stand-in), in inches.
namespace GrapeCity.ActiveReports
{
    public class Margins
    {
        public float Left { get; set; } = 1f;
        public float Right { get; set; } = 1f;
        public float Top { get; set; } = 1f;
        public float Bottom { get; set; } = 1f;
    }
}
