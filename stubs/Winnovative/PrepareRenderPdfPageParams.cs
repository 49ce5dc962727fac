// Stands in for Winnovative's PrepareRenderPdfPageParams: the page (1-based number) handed to PrepareRenderPdfPageEvent.
namespace Winnovative
{
    public class PrepareRenderPdfPageParams
    {
        public PrepareRenderPdfPageParams(int pageNumber, PdfPage page)
        {
            PageNumber = pageNumber;
            Page = page;
        }

        public int PageNumber { get; private set; }

        public PdfPage Page { get; private set; }
    }
}
