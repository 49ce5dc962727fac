// Stands in for DataDynamics ActiveReports' ImageQuality enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports.Export.Pdf
{
    public enum ImageQuality
    {
        Lowest, Medium, Highest, High
    }
}
