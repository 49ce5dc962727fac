// Stands in for ScottPlot.Orientation (ScottPlot 4.x API): the members the packs use.
namespace ScottPlot
{
    public enum Orientation
    {
        Horizontal,
        Vertical
    }
}
