// Stands in for Winnovative's LineElement: a line added to a header or footer; the text-only stand-in keeps it but draws no lines.
using System.Drawing;

namespace Winnovative
{
    public class LineElement
    {
        public LineElement(float x1, float y1, float x2, float y2)
        {
            X1 = x1;
            Y1 = y1;
            X2 = x2;
            Y2 = y2;
        }

        public float X1 { get; }

        public float Y1 { get; }

        public float X2 { get; }

        public float Y2 { get; }

        public Color ForeColor { get; set; }
    }
}
