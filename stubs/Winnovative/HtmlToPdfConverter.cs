// Stands in for Winnovative's HtmlToPdfConverter: writes the text of the HTML (header, body, footer) as a plain PDF; it lays out no HTML.
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace Winnovative
{
    public class HtmlToPdfConverter
    {
        // No key is accepted by the stand-in, so every document it writes is marked as an evaluation copy.
        public string LicenseKey { get; set; }

        public PdfViewerPreferences PdfViewerPreferences { get; } = new PdfViewerPreferences();

        public PdfDocumentOptions PdfDocumentOptions { get; } = new PdfDocumentOptions();

        public PdfHeaderOptions PdfHeaderOptions { get; } = new PdfHeaderOptions();

        public PdfFooterOptions PdfFooterOptions { get; } = new PdfFooterOptions();

        public int HtmlViewerWidth { get; set; }

        public bool ClipHtmlView { get; set; }

        public int ConversionDelay { get; set; }

        public bool LocalFilesAccessEnabled { get; set; }

        public event PrepareRenderPdfPageDelegate PrepareRenderPdfPageEvent;

        /// <summary>
        /// Writes one page: the header (if the page shows it), the body text and the footer.
        /// </summary>
        public void ConvertHtmlToFile(string htmlString, string baseUrl, string outputFilePath)
        {
            var page = new PdfPage { ShowHeader = PdfDocumentOptions.ShowHeader, ShowFooter = PdfDocumentOptions.ShowFooter };
            PrepareRenderPdfPageEvent?.Invoke(new PrepareRenderPdfPageParams(1, page));

            var lines = new List<string> { "Evaluation copy" };
            if (page.ShowHeader)
                PdfHeaderOptions.Elements.ForEach(x => lines.AddRange(HtmlText.Lines(x.HtmlString)));
            lines.AddRange(HtmlText.Lines(htmlString));
            if (page.ShowFooter)
                PdfFooterOptions.Elements.ForEach(x => lines.AddRange(HtmlText.Lines(x.HtmlString)));
            File.WriteAllBytes(outputFilePath, TextPdf.Write(lines, PdfDocumentOptions));
        }

        /// <summary>
        /// Fetches the page at the URL and writes it as ConvertHtmlToFile does, returning the PDF's bytes.
        /// </summary>
        public byte[] ConvertUrl(string url)
        {
            string html;
            using (var client = new WebClient { Encoding = Encoding.UTF8 })
                html = client.DownloadString(url);
            string path = Path.GetTempFileName();
            try
            {
                ConvertHtmlToFile(html, url, path);
                return File.ReadAllBytes(path);
            }
            finally
            {
                File.Delete(path);
            }
        }
    }
}
