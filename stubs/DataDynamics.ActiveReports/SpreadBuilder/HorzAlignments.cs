// Stands in for DataDynamics SpreadBuilder's HorzAlignments enumeration (spreadsheet writer).
namespace DataDynamics.SpreadBuilder.Style
{
    public enum HorzAlignments
    {
        General, Left, Center, Right, Fill, Justify, CenterAcrossSelection
    }
}
