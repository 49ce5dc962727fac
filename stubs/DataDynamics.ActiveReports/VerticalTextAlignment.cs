// Stands in for DataDynamics ActiveReports' VerticalTextAlignment enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum VerticalTextAlignment
    {
        Top, Middle, Bottom
    }
}
