// Stands in for DataDynamics ActiveReports' SizeModes enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum SizeModes
    {
        Clip, Stretch, Zoom
    }
}
