// Stands in for ActiveReports' RichTextBox (report renderer stand-in): HTML or RTF content is kept and printed as its plain text.
using System.Text.RegularExpressions;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class RichTextBox : TextControl
    {
        private string _html = "";
        private string _rtf = "";
        public bool AutoReplaceFields { get; set; }
        public bool Multiline { get { return MultiLine; } set { MultiLine = value; } }
        public System.Drawing.Font SelectionFont { get; set; }
        public int SelectionStart { get; set; }
        public int SelectionLength { get; set; }
        public string Html
        {
            get { return _html; }
            set { _html = value ?? ""; Text = System.Net.WebUtility.HtmlDecode(Regex.Replace(_html, "<[^>]*>", "")); }
        }
        public string RTF
        {
            get { return _rtf; }
            set { _rtf = value ?? ""; Text = Regex.Replace(Regex.Replace(_rtf, @"\\[a-z]+-?\d* ?|[{}]", ""), @"\s+", " ").Trim(); }
        }
    }
}
