// Stands in for a DataDynamics SpreadBuilder sheet column (spreadsheet writer); Width is in twips.
namespace DataDynamics.SpreadBuilder
{
    public class DDColumn
    {
        public int Width { get; set; }
    }
}
