// Stands in for ScottPlot.MarkerShape (ScottPlot 4.x API): the members the packs use.
namespace ScottPlot
{
    public enum MarkerShape
    {
        filledCircle
    }
}
