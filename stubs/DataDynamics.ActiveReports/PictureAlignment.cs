// Stands in for DataDynamics ActiveReports' PictureAlignment enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum PictureAlignment
    {
        TopLeft, TopRight, Center, BottomLeft, BottomRight
    }
}
