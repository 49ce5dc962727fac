// Stands in for ScottPlot.Drawing.Font (ScottPlot 4.x API).
namespace ScottPlot.Drawing
{
    public class Font
    {
        public string Name { get; set; }

        public bool Bold { get; set; }
    }
}
