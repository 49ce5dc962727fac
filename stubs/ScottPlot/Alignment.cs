// Stands in for ScottPlot.Alignment (ScottPlot 4.x API): the members the packs use.
namespace ScottPlot
{
    public enum Alignment
    {
        LowerLeft,
        LowerCenter
    }
}
