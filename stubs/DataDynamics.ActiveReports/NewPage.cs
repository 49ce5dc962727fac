// Stands in for DataDynamics ActiveReports' NewPage enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum NewPage
    {
        None, Before, After, BeforeAfter
    }
}
