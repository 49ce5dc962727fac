// Stands in for DataDynamics ActiveReports' ShapeType enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum ShapeType
    {
        Rectangle, Ellipse, RoundRect
    }
}
