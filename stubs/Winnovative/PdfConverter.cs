// Stands in for Winnovative's PdfConverter: fetches the page (or reads the file) and writes its text as a plain PDF; it lays out no HTML and runs no JavaScript.
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace Winnovative
{
    public class PdfConverter
    {
        public bool JavaScriptEnabled { get; set; }

        public string MediaType { get; set; }

        // No key is accepted by the stand-in, so every document it writes is marked as an evaluation copy.
        public string LicenseKey { get; set; }

        public NameValueCollection HttpRequestCookies { get; } = new NameValueCollection();

        public NameValueCollection HttpRequestHeaders { get; } = new NameValueCollection();

        public PdfDocumentOptions PdfDocumentOptions { get; } = new PdfDocumentOptions();

        public byte[] GetPdfBytesFromUrl(string url)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            foreach (string name in HttpRequestHeaders)
            {
                request.Headers.Add(name, HttpRequestHeaders[name]);
            }
            List<string> cookies = new List<string>();
            foreach (string name in HttpRequestCookies)
            {
                cookies.Add(name + "=" + HttpRequestCookies[name]);
            }
            if (cookies.Count > 0)
            {
                request.Headers[HttpRequestHeader.Cookie] = string.Join("; ", cookies);
            }
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            using (MemoryStream body = new MemoryStream())
            {
                response.GetResponseStream().CopyTo(body);
                Match charset = Regex.Match(response.ContentType ?? "", @"charset=""?([\w.:-]+)", RegexOptions.IgnoreCase);
                Encoding encoding = charset.Success ? Encoding.GetEncoding(charset.Groups[1].Value) : Encoding.UTF8;
                return Render(encoding.GetString(body.ToArray()));
            }
        }

        public byte[] GetPdfBytesFromHtmlFile(string htmlFilePath)
        {
            return Render(File.ReadAllText(htmlFilePath));
        }

        private byte[] Render(string html)
        {
            List<string> lines = new List<string> { "Evaluation copy" };
            lines.AddRange(HtmlText.Lines(html));
            return TextPdf.Write(lines, PdfDocumentOptions);
        }
    }
}
