// Stands in for ActiveReports' ReportInfo (report renderer stand-in): page number text from its FormatString.
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class ReportInfo : TextControl
    {
        public string FormatString { get; set; } = "";
    }
}
