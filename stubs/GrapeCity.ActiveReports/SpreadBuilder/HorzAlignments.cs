// Stands in for SpreadBuilder's HorzAlignments enumeration (spreadsheet writer).
namespace GrapeCity.SpreadBuilder.Style
{
    public enum HorzAlignments
    {
        General, Left, Center, Right, Fill, Justify, CenterAcrossSelection
    }
}
