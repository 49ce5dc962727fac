// Stands in for CDO's Message (cdosys): CreateMHTMLBody fetches the page over HTTP, sending the configured cookies, with the style sheets and images it links (unless the flags suppress them), and keeps them as an MHTML message, one part each.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using ADODB;

namespace CDO
{
    public class MessageClass : Message
    {
        private const string HttpCookies = "http://schemas.microsoft.com/cdo/configuration/httpcookies";
        private const string Value = @"\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+))";

        private static readonly Regex StyleSheetLink = new Regex(@"<link\b(?=[^>]*\srel\s*=\s*[""']?stylesheet\b)[^>]*\shref" + Value, RegexOptions.IgnoreCase);
        private static readonly Regex ImageSource = new Regex(@"<img\b[^>]*\ssrc" + Value, RegexOptions.IgnoreCase);
        private static readonly Regex CssUrl = new Regex(@"url\(\s*(?:""([^""]*)""|'([^']*)'|([^)\s]*))\s*\)", RegexOptions.IgnoreCase);

        private byte[] message = new byte[0];

        public Configuration Configuration { get; set; } = new ConfigurationClass();

        public void CreateMHTMLBody(string URL, CdoMHTMLFlags Flags = CdoMHTMLFlags.cdoSuppressNone, string UserName = "", string Password = "")
        {
            string contentType;
            Uri location;
            byte[] page = Fetch(new Uri(URL), UserName, Password, out contentType, out location);
            string boundary = "----=_NextPart_" + Guid.NewGuid().ToString("N");
            StringBuilder mhtml = new StringBuilder("MIME-Version: 1.0\r\nContent-Type: multipart/related; type=\"text/html\"; boundary=\"" + boundary + "\"\r\n\r\n");
            AddPart(mhtml, boundary, contentType ?? "text/html", location, page);
            // The page comes first in the list, so links back to it are not fetched again.
            List<Uri> linked = new List<Uri> { location };
            string html = Encoding.UTF8.GetString(page);
            // The stub only collects style-sheet links, img sources and CSS url() references, so
            // among the flags only cdoSuppressImages and cdoSuppressStyleSheets change its output;
            // real CDO also embeds frames, objects and background sounds and honors
            // cdoSuppressFrames, cdoSuppressObjects and cdoSuppressBGSounds for them, whereas here
            // those flags are ignored and such parts never appear.
            bool images = (Flags & CdoMHTMLFlags.cdoSuppressImages) == 0;
            if ((Flags & CdoMHTMLFlags.cdoSuppressStyleSheets) == 0) AddLinks(StyleSheetLink, html, location, linked);
            int styleSheets = linked.Count;
            if (images)
            {
                AddLinks(ImageSource, html, location, linked);
                AddLinks(CssUrl, html, location, linked);
            }
            for (int i = 1; i < linked.Count; i++)
            {
                try
                {
                    byte[] file = Fetch(linked[i], UserName, Password, out contentType, out location);
                    AddPart(mhtml, boundary, contentType ?? "application/octet-stream", linked[i], file);
                    // A style sheet's url() images resolve against the style sheet.
                    if (i < styleSheets && images) AddLinks(CssUrl, Encoding.UTF8.GetString(file), location, linked);
                }
                catch (WebException)
                {
                    // A linked file that cannot be fetched is left out; the page is saved without it.
                }
            }
            message = Encoding.ASCII.GetBytes(mhtml.Append("--" + boundary + "--\r\n").ToString());
        }

        public ADODB.Stream GetStream()
        {
            StreamClass stream = new StreamClass();
            stream.Write(message);
            return stream;
        }

        private byte[] Fetch(Uri url, string userName, string password, out string contentType, out Uri location)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            object cookies = ((FieldClass)Configuration.Fields[HttpCookies]).UnderlyingValue;
            if (cookies != null)
            {
                request.Headers[HttpRequestHeader.Cookie] = Convert.ToString(cookies);
            }
            if (!string.IsNullOrEmpty(userName))
            {
                request.Credentials = new NetworkCredential(userName, password);
            }
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            using (MemoryStream body = new MemoryStream())
            {
                response.GetResponseStream().CopyTo(body);
                contentType = string.IsNullOrEmpty(response.ContentType) ? null : response.ContentType;
                location = response.ResponseUri;
                return body.ToArray();
            }
        }

        private static void AddPart(StringBuilder mhtml, string boundary, string contentType, Uri location, byte[] body)
        {
            mhtml.Append("--" + boundary + "\r\nContent-Type: " + contentType + "\r\nContent-Transfer-Encoding: base64\r\n" +
                "Content-Location: " + location.AbsoluteUri + "\r\n\r\n" +
                Convert.ToBase64String(body, Base64FormattingOptions.InsertLineBreaks) + "\r\n");
        }

        /// <summary>Adds each http(s) address the pattern finds in the text, resolved against baseUrl, that is not in the list yet.</summary>
        private static void AddLinks(Regex pattern, string text, Uri baseUrl, List<Uri> linked)
        {
            foreach (Match match in pattern.Matches(text))
            {
                string value = WebUtility.HtmlDecode(match.Groups[1].Value + match.Groups[2].Value + match.Groups[3].Value).Trim();
                Uri url;
                if (value.Length > 0 && Uri.TryCreate(baseUrl, value, out url) && (url.Scheme == Uri.UriSchemeHttp || url.Scheme == Uri.UriSchemeHttps) && !linked.Contains(url))
                {
                    linked.Add(url);
                }
            }
        }
    }
}
