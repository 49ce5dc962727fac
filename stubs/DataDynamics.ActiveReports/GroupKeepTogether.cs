// Stands in for DataDynamics ActiveReports' GroupKeepTogether enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum GroupKeepTogether
    {
        None, FirstDetail, All
    }
}
