// Stands in for DataDynamics ActiveReports' Shape control (report renderer stand-in).
using System.Drawing;

namespace DataDynamics.ActiveReports
{
    public class Shape : ARControl
    {
        public ShapeType Style { get; set; }
        public float LineWeight { get; set; } = 1;
        public LineStyle LineStyle { get; set; } = LineStyle.Solid;
        public Color LineColor { get; set; } = Color.Black;
        public float RoundingRadius { get; set; }
    }
}
