// Stands in for Aspose.Pdf's Document (PDF renderer stand-in): opens a PDF for its pages and their sizes.
namespace Aspose.Pdf
{
    public class Document : System.IDisposable
    {
        public Document(string fileName) { Pages = new PageCollection(PdfFile.PageSizes(fileName)); }

        public PageCollection Pages { get; }

        public void Dispose() { }
    }
}
