// Stands in for ActiveReports' TextBox (report renderer stand-in): a bound or set value shown through its OutputFormat, with running summaries.
using System;
using System.Globalization;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class TextBox : TextControl
    {
        private object _value;
        public string OutputFormat { get; set; } = "";
        public SummaryType SummaryType { get; set; }
        public SummaryFunc SummaryFunc { get; set; }
        public SummaryRunning SummaryRunning { get; set; }
        public string SummaryGroup { get; set; } = "";
        public string DistinctField { get; set; } = "";
        public bool CountNullValues { get; set; }
        public bool RightToLeft { get; set; }
        public object Value
        {
            get { return _value; }
            set
            {
                _value = value;
                if (value == null || value == DBNull.Value) { Text = ""; return; }
                if (!string.IsNullOrEmpty(OutputFormat) && value is IFormattable f)
                {
                    try { Text = f.ToString(OutputFormat, CultureInfo.CurrentCulture); return; }
                    catch (FormatException) { }
                }
                Text = Convert.ToString(value, CultureInfo.CurrentCulture);
            }
        }
    }
}
