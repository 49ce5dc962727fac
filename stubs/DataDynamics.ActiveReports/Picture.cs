// Stands in for DataDynamics ActiveReports' Picture control (report renderer stand-in).
using System.Drawing;

namespace DataDynamics.ActiveReports
{
    public class Picture : ARControl
    {
        public Image Image { get; set; }
        public PictureAlignment PictureAlignment { get; set; }
        public SizeModes SizeMode { get; set; }
        public LineStyle LineStyle { get; set; }
    }
}
