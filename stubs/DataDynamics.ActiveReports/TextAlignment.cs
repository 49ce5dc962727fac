// Stands in for DataDynamics ActiveReports' TextAlignment enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum TextAlignment
    {
        Left, Right, Center, Justify
    }
}
