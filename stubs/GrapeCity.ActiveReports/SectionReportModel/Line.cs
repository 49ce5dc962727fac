// Stands in for ActiveReports' Line (report renderer stand-in): drawn nowhere; its end points are kept.
using System.Drawing;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class Line : ARControl
    {
        public float X1 { get; set; }
        public float X2 { get; set; }
        public float Y1 { get; set; }
        public float Y2 { get; set; }
        public Color LineColor { get; set; } = Color.Black;
        public LineStyle LineStyle { get; set; }
        public float LineWeight { get; set; } = 1f;
    }
}
