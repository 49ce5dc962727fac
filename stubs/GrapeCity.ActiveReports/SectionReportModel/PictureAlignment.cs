// Stands in for ActiveReports' PictureAlignment enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum PictureAlignment
    {
        TopLeft, TopRight, Center, BottomLeft, BottomRight
    }
}
