// Stands in for DataDynamics ActiveReports' Label control (report renderer stand-in); Value reads and writes the text.
namespace DataDynamics.ActiveReports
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
