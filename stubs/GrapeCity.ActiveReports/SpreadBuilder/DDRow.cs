// Stands in for a SpreadBuilder sheet row (spreadsheet writer); Height is in twips.
namespace GrapeCity.SpreadBuilder
{
    public class DDRow
    {
        public int Height { get; set; }
    }
}
