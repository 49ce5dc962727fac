// Stands in for ScottPlot.Plot (ScottPlot 4.x API; NuGet serves only 5.x): a plain renderer stand-in that keeps the series and hands back blank bitmaps of the requested size.
using System.Collections.Generic;
using System.Drawing;
using ScottPlot.Renderable;

namespace ScottPlot
{
    public class Plot
    {
        private readonly int m_width;
        private readonly int m_height;
        private readonly List<string> m_labels = new List<string>();
        private readonly Legend m_legend = new Legend();

        public Plot(int width = 800, int height = 600)
        {
            m_width = width;
            m_height = height;
        }

        public Axis XAxis { get; } = new Axis();

        public Axis YAxis { get; } = new Axis();

        public Axis XAxis2 { get; } = new Axis();

        public Axis YAxis2 { get; } = new Axis();

        public string TitleText { get; private set; }

        public void Title(string label, bool? bold = null, Color? color = null, float? fontSize = null, string fontName = null)
        {
            TitleText = label;
        }

        public void AddPoint(double x, double y, Color? color = null, float size = 5, MarkerShape shape = MarkerShape.filledCircle, string label = null)
        {
            m_labels.Add(label);
        }

        public void AddScatterLines(double[] xs, double[] ys, Color? color = null, float lineWidth = 1, LineStyle lineStyle = LineStyle.Solid, string label = null)
        {
            m_labels.Add(label);
        }

        /// <summary>
        /// This stub ignores axis limits, margins and the grid, whereas ScottPlot applies them when
        /// it renders.
        /// </summary>
        public void SetAxisLimitsY(double yMin, double yMax)
        {
        }

        public void Margins(double? x = null, double? y = null)
        {
        }

        public void Grid(bool? enable = null, Color? color = null)
        {
        }

        public Legend Legend(bool? enable = null, Alignment? location = null)
        {
            if (location.HasValue)
            {
                m_legend.Location = location.Value;
            }
            return m_legend;
        }

        /// <summary>
        /// This stub gives a blank white bitmap of the constructor's size, whereas ScottPlot draws
        /// the plot into it.
        /// </summary>
        public Bitmap GetBitmap(bool lowQuality = false)
        {
            return BlankBitmap(m_width, m_height);
        }

        public Bitmap RenderLegend(bool lowQuality = false)
        {
            // One 40-pixel row (or 300-pixel column) per labelled series, depending on the orientation.
            int count = System.Math.Max(1, m_labels.Count);
            return m_legend.Orientation == Orientation.Vertical ? BlankBitmap(300, 40 * count) : BlankBitmap(300 * count, 40);
        }

        private static Bitmap BlankBitmap(int width, int height)
        {
            var bitmap = new Bitmap(width, height);
            using (var g = Graphics.FromImage(bitmap))
            {
                g.Clear(Color.White);
            }
            return bitmap;
        }
    }
}
