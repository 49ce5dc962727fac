// Stands in for DataDynamics ActiveReports' Line control (report renderer stand-in): Left/Top/Width move the end points.
using System.Drawing;

namespace DataDynamics.ActiveReports
{
    public class Line : ARControl
    {
        public float X1 { get; set; }
        public float Y1 { get; set; }
        public float X2 { get; set; }
        public float Y2 { get; set; }
        public float LineWeight { get; set; } = 1;
        public LineStyle LineStyle { get; set; } = LineStyle.Solid;
        public Color LineColor { get; set; } = Color.Black;

        public override float Left { get { return X1; } set { float w = X2 - X1; X1 = value; X2 = value + w; } }
        public override float Top { get { return Y1; } set { float h = Y2 - Y1; Y1 = value; Y2 = value + h; } }
        public override float Width { get { return X2 - X1; } set { X2 = X1 + value; } }
        public override float Height { get { return Y2 - Y1; } set { Y2 = Y1 + value; } }
    }
}
