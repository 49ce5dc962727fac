// Stands in for ScottPlot.Renderable.Axis (ScottPlot 4.x API): keeps the label it is given.
using System.Drawing;

namespace ScottPlot.Renderable
{
    public class Axis
    {
        public string LabelText { get; private set; }

        public void Label(string label = null, Color? color = null, float? fontSize = null, bool? bold = null, string fontName = null)
        {
            LabelText = label;
        }

        /// <summary>
        /// Ignored here, whereas ScottPlot applies these styles when it renders.
        /// </summary>
        public void Line(bool? visible = null, Color? color = null, float? width = null)
        {
        }

        public void MajorGrid(bool? enable = null, Color? color = null, float? lineWidth = null, LineStyle? lineStyle = null)
        {
        }

        public void TickLabelStyle(Color? color = null, string fontName = null, float? fontSize = null, bool? bold = null)
        {
        }
    }
}
