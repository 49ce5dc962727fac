// Stands in for DataDynamics ActiveReports' LineStyle enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum LineStyle
    {
        Transparent, Solid, Dash, Dot, DashDot, DashDotDot
    }
}
