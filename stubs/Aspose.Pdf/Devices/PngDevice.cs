// Stands in for Aspose.Pdf's PngDevice (PDF renderer stand-in): writes a blank white PNG of the page's size; page content is not drawn.
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace Aspose.Pdf.Devices
{
    public class PngDevice
    {
        private readonly int _width;
        private readonly int _height;
        private readonly Resolution _resolution;

        public PngDevice(Resolution resolution) : this(0, 0, resolution) { }

        public PngDevice(int width, int height, Resolution resolution)
        {
            _width = width;
            _height = height;
            _resolution = resolution;
        }

        public RenderingOptions RenderingOptions { get; set; } = new RenderingOptions();

        public void Process(Page page, string outputFileName)
        {
            // Without a size the page's points are scaled by the resolution (72 points an inch).
            int w = _width > 0 ? _width : (int)Math.Round(page.Rect.Width * _resolution.X / 72.0);
            int h = _height > 0 ? _height : (int)Math.Round(page.Rect.Height * _resolution.Y / 72.0);
            BlankImage.Save(w, h, outputFileName, ImageFormat.Png);
        }
    }
}
