// Part of the ActiveReports stand-in: what the text-showing controls share (text, style, alignment, font).
using System.Drawing;
using GrapeCity.ActiveReports.Document.Section;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public abstract class TextControl : ARControl
    {
        public virtual string Text { get; set; } = "";
        public string Style { get; set; } = "";
        public string ClassName { get; set; } = "Normal";
        public TextAlignment Alignment { get; set; }
        public VerticalTextAlignment VerticalAlignment { get; set; }
        public WrapMode WrapMode { get; set; }
        public bool MultiLine { get; set; } = true;
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public Color ForeColor { get; set; }
        public Font Font { get; set; }
        public PaddingEx Padding { get; set; }
    }
}
