// Stands in for ActiveReports' ImageQuality enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.Export.Pdf.Section
{
    public enum ImageQuality
    {
        Lowest, Medium, High
    }
}
