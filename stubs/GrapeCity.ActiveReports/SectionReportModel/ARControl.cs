// Stands in for ActiveReports' ARControl (report renderer stand-in): position, data field and border of a control on a section.
using System.ComponentModel;
using System.Drawing;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class ARControl : ISupportInitialize
    {
        private readonly Border _border = new Border();
        public string Name { get; set; } = "";
        public virtual float Left { get; set; }
        public virtual float Top { get; set; }
        public virtual float Width { get; set; }
        public virtual float Height { get; set; } = 0.2f;
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public string DataField { get; set; } = "";
        public Color BackColor { get; set; }
        public string HyperLink { get; set; } = "";
        public Border Border { get { return _border; } }
        /// <summary>The section the control was added to.</summary>
        public Section Parent { get; internal set; }
        public RectangleF Bounds
        {
            get { return new RectangleF(Left, Top, Width, Height); }
            set { Left = value.Left; Top = value.Top; Width = value.Width; Height = value.Height; }
        }
        public PointF Location
        {
            get { return new PointF(Left, Top); }
            set { Left = value.X; Top = value.Y; }
        }
        public SizeF Size
        {
            get { return new SizeF(Width, Height); }
            set { Width = value.Width; Height = value.Height; }
        }
        public void BeginInit() { }
        public void EndInit() { }
        public void BringToFront() { Parent?.Controls.Move(this, true); }
        public void SendToBack() { Parent?.Controls.Move(this, false); }
    }
}
