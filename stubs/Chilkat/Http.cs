// Stands in for Chilkat's Http: sends an HttpRequest to a host through .NET's HttpWebRequest (form-encoded POST or query-string GET).
using System;
using System.IO;
using System.Net;
using System.Text;

namespace Chilkat
{
    public class Http
    {
        /// <summary>Seconds.</summary>
        public int ConnectTimeout { get; set; } = 30;
        /// <summary>Seconds.</summary>
        public int ReadTimeout { get; set; } = 20;
        public string LastErrorText { get; private set; } = "";

        /// <summary>
        /// Sends the request to domain:port; null when no response could be had (LastErrorText
        /// says why). A response with an error status is returned with that status.
        /// </summary>
        public HttpResponse SynchronousRequest(string domain, int port, bool ssl, HttpRequest request)
        {
            LastErrorText = "";
            string query = request.EncodedParams();
            bool post = request.HttpVerb == "POST";
            UriBuilder uri = new UriBuilder(ssl ? "https" : "http", domain, port, request.Path);
            if (!post && query.Length > 0) uri.Query = query;
            try
            {
                HttpWebRequest web = (HttpWebRequest)WebRequest.Create(uri.Uri);
                web.Method = request.HttpVerb;
                web.Timeout = ConnectTimeout * 1000;
                web.ReadWriteTimeout = ReadTimeout * 1000;
                if (post)
                {
                    byte[] body = Encoding.UTF8.GetBytes(query);
                    web.ContentType = "application/x-www-form-urlencoded";
                    web.ContentLength = body.Length;
                    using (Stream s = web.GetRequestStream()) s.Write(body, 0, body.Length);
                }
                HttpWebResponse response;
                try
                {
                    response = (HttpWebResponse)web.GetResponse();
                }
                catch (WebException ex) when (ex.Response is HttpWebResponse)
                {
                    response = (HttpWebResponse)ex.Response;
                }
                using (response)
                using (StreamReader reader = new StreamReader(response.GetResponseStream()))
                {
                    return new HttpResponse { StatusCode = (int)response.StatusCode, BodyStr = reader.ReadToEnd() };
                }
            }
            catch (Exception ex) when (ex is WebException || ex is IOException || ex is UriFormatException || ex is NotSupportedException)
            {
                LastErrorText = ex.Message;
                return null;
            }
        }
    }
}
