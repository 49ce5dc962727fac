// Stands in for Aspose.Pdf's Rectangle (PDF renderer stand-in): a page box in points.
namespace Aspose.Pdf
{
    public class Rectangle
    {
        public Rectangle(double llx, double lly, double urx, double ury) { LLX = llx; LLY = lly; URX = urx; URY = ury; }
        public double LLX { get; }
        public double LLY { get; }
        public double URX { get; }
        public double URY { get; }
        public double Width { get { return URX - LLX; } }
        public double Height { get { return URY - LLY; } }
    }
}
