// Stands in for ActiveReports' RepeatStyle enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum RepeatStyle
    {
        None, OnPage, All, OnColumn, OnPageIncludeNoDetail
    }
}
