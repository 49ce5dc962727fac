// Stands in for ActiveReports' Picture (report renderer stand-in): the image is kept, not drawn.
using System.Drawing;
using System.IO;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class Picture : ARControl
    {
        public Image Image { get; set; }
        public Stream ImageData { get; set; }
        public byte[] ImageBytes { get; set; }
        public PictureAlignment PictureAlignment { get; set; }
        public SizeModes SizeMode { get; set; }
        public Color LineColor { get; set; } = Color.Black;
        public float LineWeight { get; set; } = 1f;
        public LineStyle LineStyle { get; set; }
    }
}
