// Stands in for ActiveReports' SubReport (report renderer stand-in): the inner report runs where the control prints.
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class SubReport : ARControl
    {
        public SectionReport Report { get; set; }
        public string ReportName { get; set; } = "";
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public bool CloseBorder { get; set; }
    }
}
