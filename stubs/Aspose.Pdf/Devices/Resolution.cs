// Stands in for Aspose.Pdf's Resolution (PDF renderer stand-in).
namespace Aspose.Pdf.Devices
{
    public class Resolution
    {
        public Resolution(int value) { X = value; Y = value; }
        public int X { get; }
        public int Y { get; }
    }
}
