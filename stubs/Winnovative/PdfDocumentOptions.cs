// Stands in for Winnovative's PdfDocumentOptions: the page settings 001 sets before converting.
namespace Winnovative
{
    public class PdfDocumentOptions
    {
        public PdfPageSize PdfPageSize { get; set; } = PdfPageSize.Letter;

        public PdfCompressionLevel PdfCompressionLevel { get; set; }

        public PdfPageOrientation PdfPageOrientation { get; set; }

        public bool FitWidth { get; set; }

        public float LeftMargin { get; set; }

        public float RightMargin { get; set; }

        public float TopMargin { get; set; }

        public float BottomMargin { get; set; }

        public bool ShowHeader { get; set; }

        public bool ShowFooter { get; set; }

        public bool TableHeaderRepeatEnabled { get; set; }

        public float BottomSpacing { get; set; }
    }
}
