// Part of the Aspose.Pdf stand-in (PDF renderer): reads the page count and page sizes from a PDF's page objects; nothing is rendered.
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace Aspose.Pdf
{
    internal static class PdfFile
    {
        /// <summary>The MediaBox size (in points) of each /Type /Page object; a page without one is 612 x 792 (Letter).</summary>
        internal static List<Rectangle> PageSizes(string path)
        {
            string text = Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(path));
            if (!text.StartsWith("%PDF")) throw new InvalidDataException("Not a PDF file: " + path);
            var sizes = new List<Rectangle>();
            foreach (Match page in Regex.Matches(text, @"/Type\s*/Page(?!s)[\s\S]*?endobj"))
            {
                Match box = Regex.Match(page.Value, @"/MediaBox\s*\[\s*([-\d.]+)\s+([-\d.]+)\s+([-\d.]+)\s+([-\d.]+)\s*\]");
                if (!box.Success) { sizes.Add(new Rectangle(0, 0, 612, 792)); continue; }
                double[] n = new double[4];
                for (int i = 0; i < 4; i++) n[i] = double.Parse(box.Groups[i + 1].Value, CultureInfo.InvariantCulture);
                sizes.Add(new Rectangle(n[0], n[1], n[2], n[3]));
            }
            return sizes;
        }
    }
}
