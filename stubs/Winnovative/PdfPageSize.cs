// Stands in for Winnovative's PdfPageSize: a page size in points (1/72 inch), portrait.
namespace Winnovative
{
    public class PdfPageSize
    {
        public static readonly PdfPageSize Letter = new PdfPageSize(612f, 792f);

        public static readonly PdfPageSize A4 = new PdfPageSize(595f, 842f);

        public PdfPageSize(float width, float height)
        {
            Width = width;
            Height = height;
        }

        public float Width { get; }

        public float Height { get; }
    }
}
