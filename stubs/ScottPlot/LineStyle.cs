// Stands in for ScottPlot.LineStyle (ScottPlot 4.x API): the members the packs use.
namespace ScottPlot
{
    public enum LineStyle
    {
        Solid,
        Dot
    }
}
