// Stands in for DataDynamics ActiveReports' ARControl (report renderer stand-in): position and binding shared by all report controls.
using System.Drawing;

namespace DataDynamics.ActiveReports
{
    public abstract class ARControl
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
        public Border Border { get { return _border; } }
        /// <summary>The section the control was added to.</summary>
        public object Parent { get; internal set; }
        public RectangleF Bounds
        {
            get { return new RectangleF(Left, Top, Width, Height); }
            set { Left = value.Left; Top = value.Top; Width = value.Width; Height = value.Height; }
        }
    }
}
