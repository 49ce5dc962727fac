// Part of the DataDynamics ActiveReports stand-in (report renderer): text, style and alignment shared by Label and TextBox.
using System.Drawing;

namespace DataDynamics.ActiveReports
{
    public abstract class TextControl : ARControl
    {
        public virtual string Text { get; set; } = "";
        public string Style { get; set; } = "";
        public string ClassName { get; set; } = "Normal";
        public TextAlignment Alignment { get; set; }
        public VerticalTextAlignment VerticalAlignment { get; set; }
        public bool MultiLine { get; set; } = true;
        public bool WordWrap { get; set; } = true;
        public Color ForeColor { get; set; }
        public Font Font { get; set; }
        public PaddingEx Padding { get; set; }
    }
}
