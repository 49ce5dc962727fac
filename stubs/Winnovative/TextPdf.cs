// Part of the stand-in for Winnovative's PdfConverter: writes lines of text as a minimal PDF (Helvetica, wrapped to the margins, as many pages as needed).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace Winnovative
{
    internal static class TextPdf
    {
        private const float FontSize = 10f;
        private const float Leading = 13f;

        public static byte[] Write(IEnumerable<string> lines, PdfDocumentOptions options)
        {
            float width = options.PdfPageSize.Width;
            float height = options.PdfPageSize.Height;
            if (options.PdfPageOrientation == PdfPageOrientation.Landscape)
            {
                width = options.PdfPageSize.Height;
                height = options.PdfPageSize.Width;
            }
            int perLine = Math.Max(1, (int)((width - options.LeftMargin - options.RightMargin) / (FontSize * 0.5f)));
            int perPage = Math.Max(1, (int)((height - options.TopMargin - options.BottomMargin) / Leading));
            List<string> wrapped = new List<string>();
            foreach (string line in lines)
            {
                Wrap(line, perLine, wrapped);
            }

            Encoding latin1 = Encoding.GetEncoding(28591);
            MemoryStream pdf = new MemoryStream();
            List<long> offsets = new List<long>();
            Action<string> put = s => { byte[] b = latin1.GetBytes(s); pdf.Write(b, 0, b.Length); };
            Action<string> obj = body => { offsets.Add(pdf.Position); put(offsets.Count + " 0 obj\n" + body + "\nendobj\n"); };

            int pages = Math.Max(1, (wrapped.Count + perPage - 1) / perPage);
            List<string> kids = new List<string>();
            for (int i = 0; i < pages; i++)
            {
                kids.Add((4 + 2 * i) + " 0 R");
            }
            put("%PDF-1.4\n");
            obj("<< /Type /Catalog /Pages 2 0 R >>");
            obj("<< /Type /Pages /Kids [" + string.Join(" ", kids) + "] /Count " + pages + " >>");
            obj("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");
            for (int i = 0; i < pages; i++)
            {
                StringBuilder content = new StringBuilder(string.Format(CultureInfo.InvariantCulture,
                    "BT /F1 {0} Tf {1} TL {2} {3} Td\n", FontSize, Leading, options.LeftMargin, height - options.TopMargin - FontSize));
                for (int j = i * perPage; j < Math.Min(wrapped.Count, (i + 1) * perPage); j++)
                {
                    content.Append('(').Append(wrapped[j].Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)")).Append(") Tj T*\n");
                }
                content.Append("ET");
                obj(string.Format(CultureInfo.InvariantCulture,
                    "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {0} {1}] /Resources << /Font << /F1 3 0 R >> >> /Contents {2} 0 R >>",
                    width, height, 5 + 2 * i));
                obj("<< /Length " + content.Length + " >>\nstream\n" + content + "\nendstream");
            }
            long xref = pdf.Position;
            put("xref\n0 " + (offsets.Count + 1) + "\n0000000000 65535 f \n");
            foreach (long offset in offsets)
            {
                put(offset.ToString("D10") + " 00000 n \n");
            }
            put("trailer\n<< /Size " + (offsets.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            return pdf.ToArray();
        }

        private static void Wrap(string line, int perLine, List<string> into)
        {
            string current = "";
            foreach (string word in line.Split(' '))
            {
                string rest = word;
                while (rest.Length > perLine)
                {
                    if (current.Length > 0)
                    {
                        into.Add(current);
                        current = "";
                    }
                    into.Add(rest.Substring(0, perLine));
                    rest = rest.Substring(perLine);
                }
                if (current.Length > 0 && current.Length + 1 + rest.Length > perLine)
                {
                    into.Add(current);
                    current = rest;
                }
                else
                {
                    current = current.Length == 0 ? rest : current + " " + rest;
                }
            }
            if (current.Length > 0)
            {
                into.Add(current);
            }
        }
    }
}
