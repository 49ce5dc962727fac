// Stands in for SpreadBuilder's cell BorderLineStyle enumeration (spreadsheet writer).
namespace GrapeCity.SpreadBuilder.Style
{
    public enum BorderLineStyle
    {
        None, Thin, Medium, Thick, Double, Dotted, Dashed
    }
}
