// Part of the Aspose.Pdf stand-in (PDF renderer): writes a blank white image in place of a rendered page.
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace Aspose.Pdf
{
    internal static class BlankImage
    {
        internal static void Save(int width, int height, string fileName, ImageFormat format)
        {
            using (var bmp = new Bitmap(Math.Max(1, width), Math.Max(1, height)))
            {
                using (var g = Graphics.FromImage(bmp)) g.Clear(Color.White);
                bmp.Save(fileName, format);
            }
        }
    }
}
