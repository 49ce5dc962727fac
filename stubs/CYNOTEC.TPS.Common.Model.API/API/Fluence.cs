// Stands in for Fluence of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
namespace CYNOTEC.TPS.Common.Model.API
{
    public class Fluence
    {
        public Fluence(float[,] pixels, double xSizeMM, double ySizeMM)
        {
            m_pixels = pixels;
            XSizeMM = xSizeMM;
            YSizeMM = ySizeMM;
        }

        private readonly float[,] m_pixels;

        public int XSizePixel { get { return m_pixels.GetLength(1); } }

        public int YSizePixel { get { return m_pixels.GetLength(0); } }

        public double XSizeMM { get; private set; }

        public double YSizeMM { get; private set; }

        public float[,] GetPixels()
        {
            return m_pixels;
        }
    }
}
