// Stands in for ActiveReports' TextAlignment enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.Document.Section
{
    public enum TextAlignment
    {
        Left, Right, Center, Justify
    }
}
