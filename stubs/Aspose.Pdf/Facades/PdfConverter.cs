// Stands in for Aspose.Pdf's Facades.PdfConverter (PDF renderer stand-in): one image per page of the bound PDF, each a blank white page of its size at 150 dpi.
using System.Collections.Generic;
using System.Drawing.Imaging;

namespace Aspose.Pdf.Facades
{
    public class PdfConverter
    {
        private List<Rectangle> _pages = new List<Rectangle>();
        private int _next;

        public int Resolution { get; set; } = 150;

        public void BindPdf(string inputFile) { _pages = PdfFile.PageSizes(inputFile); _next = 0; }

        public void DoConvert() { _next = 0; }

        public bool HasNextImage() { return _next < _pages.Count; }

        public void GetNextImage(string outputFile, ImageFormat format)
        {
            Rectangle r = _pages[_next++];
            BlankImage.Save((int)(r.Width * Resolution / 72.0), (int)(r.Height * Resolution / 72.0), outputFile, format);
        }

        public void Close() { _pages.Clear(); }
    }
}
