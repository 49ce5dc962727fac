// Stands in for Winnovative's PdfPageOrientation: the two orientations 001 chooses between.
namespace Winnovative
{
    public enum PdfPageOrientation
    {
        Portrait,
        Landscape
    }
}
