// Stands in for DataDynamics ActiveReports' SubReport control (report renderer stand-in): its report runs when the section prints.
namespace DataDynamics.ActiveReports
{
    public class SubReport : ARControl
    {
        public ActiveReport Report { get; set; }
        public string ReportName { get; set; } = "";
    }
}
