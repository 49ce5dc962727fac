// Stands in for ScottPlot.Renderable.Legend (ScottPlot 4.x API).
namespace ScottPlot.Renderable
{
    public class Legend
    {
        public bool FontBold { get; set; }

        public string FontName { get; set; }

        public float FontSize { get; set; }

        public Alignment Location { get; set; }

        public Orientation Orientation { get; set; }
    }
}
