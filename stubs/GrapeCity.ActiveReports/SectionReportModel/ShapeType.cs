// Stands in for ActiveReports' ShapeType enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum ShapeType
    {
        Rectangle, RoundRect, Ellipse
    }
}
