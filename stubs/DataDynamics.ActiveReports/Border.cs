// Stands in for DataDynamics ActiveReports' Border (report renderer stand-in).
using System.Drawing;

namespace DataDynamics.ActiveReports
{
    public class Border
    {
        public BorderLineStyle LeftStyle { get; set; }
        public BorderLineStyle RightStyle { get; set; }
        public BorderLineStyle TopStyle { get; set; }
        public BorderLineStyle BottomStyle { get; set; }
        public Color Color { get; set; } = Color.Black;
        public Color LeftColor { get; set; } = Color.Black;
        public Color RightColor { get; set; } = Color.Black;
        public Color TopColor { get; set; } = Color.Black;
        public Color BottomColor { get; set; } = Color.Black;
        public int Shadow { get; set; }
    }
}
