// Stands in for a SpreadBuilder sheet column (spreadsheet writer); Width is in twips.
namespace GrapeCity.SpreadBuilder
{
    public class DDColumn
    {
        public int Width { get; set; }
    }
}
