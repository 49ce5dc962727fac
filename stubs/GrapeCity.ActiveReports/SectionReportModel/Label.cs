// Stands in for ActiveReports' Label (report renderer stand-in): fixed text.
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class Label : TextControl
    {
        public object Value
        {
            get { return Text; }
            set { Text = value == null ? "" : value.ToString(); }
        }
    }
}
