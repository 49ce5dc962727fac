// Stands in for Aspose.Pdf's Page (PDF renderer stand-in): a page's size.
namespace Aspose.Pdf
{
    public class Page
    {
        internal Page(Rectangle rect) { Rect = rect; }
        public Rectangle Rect { get; }
    }
}
