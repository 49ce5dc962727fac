// Stands in for ActiveReports' PageSettings (report renderer stand-in): paper size, orientation and margins in inches.
using System.Drawing.Printing;

namespace GrapeCity.ActiveReports
{
    public class PageSettings
    {
        private readonly Margins _margins = new Margins();
        public Margins Margins { get { return _margins; } }
        public global::GrapeCity.ActiveReports.Document.Section.PageOrientation Orientation { get; set; }
        public float PaperHeight { get; set; } = 11f;
        public float PaperWidth { get; set; } = 8.5f;
        public PaperKind PaperKind { get; set; } = PaperKind.Letter;
        public string PaperName { get; set; } = "";
        public bool DefaultPaperSize { get; set; } = true;
    }
}
