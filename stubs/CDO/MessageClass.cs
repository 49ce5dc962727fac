// Stands in for CDO's Message (cdosys): CreateMHTMLBody fetches the page over HTTP, sending the configured cookies, and keeps it as an MHTML message (the page itself; linked images and style sheets are not fetched).
using System;
using System.IO;
using System.Net;
using System.Text;
using ADODB;

namespace CDO
{
    public class MessageClass : Message
    {
        private const string HttpCookies = "http://schemas.microsoft.com/cdo/configuration/httpcookies";

        private byte[] message = new byte[0];

        public Configuration Configuration { get; set; } = new ConfigurationClass();

        public void CreateMHTMLBody(string URL, CdoMHTMLFlags Flags = CdoMHTMLFlags.cdoSuppressNone, string UserName = "", string Password = "")
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(URL);
            object cookies = ((FieldClass)Configuration.Fields[HttpCookies]).UnderlyingValue;
            if (cookies != null)
            {
                request.Headers[HttpRequestHeader.Cookie] = Convert.ToString(cookies);
            }
            if (!string.IsNullOrEmpty(UserName))
            {
                request.Credentials = new NetworkCredential(UserName, Password);
            }
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            using (MemoryStream body = new MemoryStream())
            {
                response.GetResponseStream().CopyTo(body);
                string boundary = "----=_NextPart_" + Guid.NewGuid().ToString("N");
                string contentType = string.IsNullOrEmpty(response.ContentType) ? "text/html" : response.ContentType;
                message = Encoding.ASCII.GetBytes(
                    "MIME-Version: 1.0\r\nContent-Type: multipart/related; type=\"text/html\"; boundary=\"" + boundary + "\"\r\n\r\n" +
                    "--" + boundary + "\r\nContent-Type: " + contentType + "\r\nContent-Transfer-Encoding: base64\r\n" +
                    "Content-Location: " + response.ResponseUri.AbsoluteUri + "\r\n\r\n" +
                    Convert.ToBase64String(body.ToArray(), Base64FormattingOptions.InsertLineBreaks) + "\r\n--" + boundary + "--\r\n");
            }
        }

        public ADODB.Stream GetStream()
        {
            StreamClass stream = new StreamClass();
            stream.Write(message);
            return stream;
        }
    }
}
