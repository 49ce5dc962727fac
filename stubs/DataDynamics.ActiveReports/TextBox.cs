// Stands in for DataDynamics ActiveReports' TextBox control (report renderer stand-in): setting Value writes Text through OutputFormat.
using System;
using System.Globalization;

namespace DataDynamics.ActiveReports
{
    public class TextBox : TextControl
    {
        private object _value;

        public string OutputFormat { get; set; } = "";
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public SummaryType SummaryType { get; set; }
        public SummaryFunc SummaryFunc { get; set; }
        public SummaryRunning SummaryRunning { get; set; }
        public string SummaryGroup { get; set; } = "";
        public string DistinctField { get; set; } = "";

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
