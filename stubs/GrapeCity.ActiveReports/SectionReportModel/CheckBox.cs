// Stands in for ActiveReports' CheckBox (report renderer stand-in): a box with a caption, printed as [x] or [ ] with the caption.
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class CheckBox : TextControl
    {
        private string _caption = "";
        public bool Checked { get; set; }
        public override string Text
        {
            get { return (Checked ? "[x] " : "[ ] ") + _caption; }
            set { _caption = value ?? ""; }
        }
    }
}
