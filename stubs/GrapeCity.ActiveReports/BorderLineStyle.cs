// Stands in for ActiveReports' BorderLineStyle enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports
{
    public enum BorderLineStyle
    {
        None, Solid, Dash, Dot, DashDot, DashDotDot, Double, ThickSolid, ThickDash, ThickDot, ThickDashDot, ThickDashDotDot, ThickDouble, ExtraThickSolid
    }
}
