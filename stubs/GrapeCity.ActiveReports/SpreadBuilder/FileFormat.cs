// Stands in for SpreadBuilder's FileFormat enumeration (spreadsheet writer); the stand-in writes SpreadsheetML for both.
namespace GrapeCity.SpreadBuilder
{
    public enum FileFormat
    {
        Xls97, OOXML
    }
}
