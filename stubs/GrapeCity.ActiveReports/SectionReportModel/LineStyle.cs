// Stands in for ActiveReports' LineStyle enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum LineStyle
    {
        Solid, Dash, Dot, DashDot, DashDotDot, Transparent
    }
}
