// Stands in for nsoftware IP*Works SSL's Webuploads component: a multipart/form-data POST of form fields and files over HTTP. RuntimeLicense is only kept; it unlocks nothing.
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace nsoftware.IPWorksSSL
{
    public class Webuploads
    {
        private readonly List<KeyValuePair<string, string>> _vars = new List<KeyValuePair<string, string>>();
        private readonly List<KeyValuePair<string, string>> _files = new List<KeyValuePair<string, string>>();

        public string RuntimeLicense { get; set; } = "";
        public string Authorization { get; set; } = "";
        public string URL { get; set; } = "";
        public string TransferredData { get; private set; } = "";

        public void AddFormVar(string name, string value) { _vars.Add(new KeyValuePair<string, string>(name, value)); }
        public void AddFileVar(string name, string fileName) { _files.Add(new KeyValuePair<string, string>(name, fileName)); }

        public void Upload()
        {
            string boundary = "----ipworks" + System.Guid.NewGuid().ToString("N");
            var req = (HttpWebRequest)WebRequest.Create(URL);
            req.Method = "POST";
            req.ContentType = "multipart/form-data; boundary=" + boundary;
            if (Authorization.Length > 0) req.Headers[HttpRequestHeader.Authorization] = Authorization;
            try
            {
                using (var s = req.GetRequestStream())
                {
                    foreach (var v in _vars)
                        Write(s, "--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + v.Key + "\"\r\n\r\n" + v.Value + "\r\n");
                    foreach (var f in _files)
                    {
                        Write(s, "--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + f.Key + "\"; filename=\"" + Path.GetFileName(f.Value) + "\"\r\nContent-Type: application/octet-stream\r\n\r\n");
                        byte[] data = File.ReadAllBytes(f.Value);
                        s.Write(data, 0, data.Length);
                        Write(s, "\r\n");
                    }
                    Write(s, "--" + boundary + "--\r\n");
                }
                using (var resp = req.GetResponse())
                using (var r = new StreamReader(resp.GetResponseStream())) TransferredData = r.ReadToEnd();
            }
            catch (WebException ex)
            {
                throw new IPWorksSSLException(151, ex.Message);
            }
        }

        private static void Write(Stream s, string text)
        {
            byte[] b = Encoding.UTF8.GetBytes(text);
            s.Write(b, 0, b.Length);
        }
    }
}
