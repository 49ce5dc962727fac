// Stands in for Winnovative's PdfCompressionLevel: the level 001 sets (the stand-in writes its text uncompressed).
namespace Winnovative
{
    public enum PdfCompressionLevel
    {
        Normal
    }
}
