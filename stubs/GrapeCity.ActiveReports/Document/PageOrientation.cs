// Stands in for ActiveReports' PageOrientation enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.Document.Section
{
    public enum PageOrientation
    {
        Default, Portrait, Landscape
    }
}
