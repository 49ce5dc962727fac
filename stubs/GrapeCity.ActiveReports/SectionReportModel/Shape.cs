// Stands in for ActiveReports' Shape (report renderer stand-in): drawn nowhere.
using System.Drawing;
using GrapeCity.ActiveReports.Controls;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class Shape : ARControl
    {
        public ShapeType Style { get; set; }
        public Color LineColor { get; set; } = Color.Black;
        public float LineWeight { get; set; } = 1f;
        public LineStyle LineStyle { get; set; }
        public CornersRadius RoundingRadius { get; set; }
    }
}
