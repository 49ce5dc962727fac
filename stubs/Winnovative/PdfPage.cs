// Stands in for Winnovative's PdfPage: a page about to be rendered and whether it shows the header and footer.
namespace Winnovative
{
    public class PdfPage
    {
        public bool ShowHeader { get; set; } = true;

        public bool ShowFooter { get; set; } = true;
    }
}
