// Stands in for ActiveReports' control Border (report renderer stand-in).
using System.Drawing;

namespace GrapeCity.ActiveReports
{
    public class Border
    {
        public BorderLineStyle LeftStyle { get; set; }
        public BorderLineStyle RightStyle { get; set; }
        public BorderLineStyle TopStyle { get; set; }
        public BorderLineStyle BottomStyle { get; set; }
        public Color LeftColor { get; set; } = Color.Black;
        public Color RightColor { get; set; } = Color.Black;
        public Color TopColor { get; set; } = Color.Black;
        public Color BottomColor { get; set; } = Color.Black;
        public int Shadow { get; set; }

        /// <summary>Sets the style of all four sides.</summary>
        public BorderLineStyle Style
        {
            get { return TopStyle; }
            set { LeftStyle = RightStyle = TopStyle = BottomStyle = value; }
        }

        /// <summary>Sets the color of all four sides.</summary>
        public Color Color
        {
            get { return TopColor; }
            set { LeftColor = RightColor = TopColor = BottomColor = value; }
        }

        public Border Clone() { return (Border)MemberwiseClone(); }
    }
}
