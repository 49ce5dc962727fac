// Stands in for DataDynamics ActiveReports' RepeatStyle enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum RepeatStyle
    {
        None, OnPage, OnColumn, All, OnPageIncludeNoDetail
    }
}
