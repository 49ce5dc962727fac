// Stands in for ActiveReports' SizeModes enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum SizeModes
    {
        Clip, Stretch, Zoom
    }
}
