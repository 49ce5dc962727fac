// Stands in for DataDynamics ActiveReports' PageSettings (report renderer stand-in); sizes are in inches.
using System.Drawing.Printing;

namespace DataDynamics.ActiveReports
{
    public class PageSettings
    {
        private readonly Margins _margins = new Margins();

        public Margins Margins { get { return _margins; } }
        public Document.PageOrientation Orientation { get; set; }
        public float PaperHeight { get; set; } = 11f;
        public float PaperWidth { get; set; } = 8.5f;
        public PaperKind PaperKind { get; set; } = PaperKind.Letter;
    }
}
