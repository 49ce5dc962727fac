// Stands in for Winnovative's PdfViewerPreferences: hints to the PDF viewer (the stand-in writes none).
namespace Winnovative
{
    public class PdfViewerPreferences
    {
        public bool FitWindow { get; set; }

        public ViewerPageLayout PageLayout { get; set; }
    }
}
