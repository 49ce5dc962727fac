// Stands in for ActiveReports' VerticalTextAlignment enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.Document.Section
{
    public enum VerticalTextAlignment
    {
        Top, Middle, Bottom
    }
}
