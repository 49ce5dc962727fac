// Stands in for a DataDynamics SpreadBuilder sheet row (spreadsheet writer); Height is in twips.
namespace DataDynamics.SpreadBuilder
{
    public class DDRow
    {
        public int Height { get; set; }
    }
}
