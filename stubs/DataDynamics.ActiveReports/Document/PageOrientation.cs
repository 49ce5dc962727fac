// Stands in for DataDynamics ActiveReports' PageOrientation enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports.Document
{
    public enum PageOrientation
    {
        Default, Portrait, Landscape
    }
}
