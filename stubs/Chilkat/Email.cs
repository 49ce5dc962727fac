// Stands in for Chilkat's Email: a message (addresses, bodies, headers, attachments) that MailMan sends through System.Net.Mail, or one read from a saved .eml and unpacked to HTML files.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Mail;
using System.Net.Mime;
using System.Text;

namespace Chilkat
{
    public class Email
    {
        private readonly List<MailAddress> _to = new List<MailAddress>();
        private readonly List<MailAddress> _cc = new List<MailAddress>();
        private readonly List<MailAddress> _bcc = new List<MailAddress>();
        private readonly List<KeyValuePair<string, string>> _headers = new List<KeyValuePair<string, string>>();
        private readonly List<KeyValuePair<string, byte[]>> _attachments = new List<KeyValuePair<string, byte[]>>();
        private readonly List<KeyValuePair<string, byte[]>> _related = new List<KeyValuePair<string, byte[]>>();
        private readonly Dictionary<string, string> _replace = new Dictionary<string, string>();
        private string _html;
        private string _text;

        public string Subject { get; set; } = "";
        public string FromAddress { get; set; } = "";
        public string FromName { get; set; } = "";
        public string ReplyTo { get; set; } = "";
        public string Uidl { get; set; } = "";
        public string LastErrorText { get; private set; } = "";
        public int NumTo { get { return _to.Count; } }
        public int NumAttachments { get { return _attachments.Count; } }

        /// <summary>"Name &lt;address&gt;" or a bare address; setting it splits the parts.</summary>
        public string From
        {
            get { return FromName.Length > 0 ? "\"" + FromName + "\" <" + FromAddress + ">" : FromAddress; }
            set
            {
                try { var a = new MailAddress(value ?? ""); FromAddress = a.Address; FromName = a.DisplayName; }
                catch (FormatException) { FromAddress = value ?? ""; FromName = ""; LastErrorText = "Invalid From address: " + value; }
            }
        }

        /// <summary>The HTML body when there is one, else the plain-text body.</summary>
        public string Body
        {
            get { return _html ?? _text ?? ""; }
            set { if (_html != null) _html = value; else _text = value; }
        }

        public bool AddTo(string name, string address) { return Add(_to, name, address); }
        public bool AddCC(string name, string address) { return Add(_cc, name, address); }
        public bool AddBcc(string name, string address) { return Add(_bcc, name, address); }
        public void ClearTo() { _to.Clear(); }
        public void ClearCC() { _cc.Clear(); }
        public void ClearBcc() { _bcc.Clear(); }
        public string GetToAddr(int index) { return index >= 0 && index < _to.Count ? _to[index].Address : null; }

        public void SetHtmlBody(string html) { _html = html; }
        public bool HasHtmlBody() { return _html != null; }
        private readonly List<KeyValuePair<string, byte[]>> _loadedParts = new List<KeyValuePair<string, byte[]>>();
        private readonly Dictionary<string, int> _loadedIds = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Reads a saved message (.eml): headers, the text and HTML bodies, and every other part (kept for UnpackHtml).</summary>
        public bool LoadEml(string path)
        {
            try
            {
                _html = null; _text = null; _loadedParts.Clear(); _loadedIds.Clear();
                string raw = Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(path));
                var headers = ReadPart(raw, out string body);
                Subject = Header(headers, "subject");
                if (Header(headers, "from").Length > 0) From = Header(headers, "from");
                // Only Subject, From and the parts are read from the file; To, CC and Reply-To
                // keep their earlier values, so NumTo and GetToAddr do not show the file's
                // recipients as they would in Chilkat.
                WalkPart(headers, body);
                return true;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is ArgumentException || ex is FormatException)
            {
                LastErrorText = ex.Message;
                return false;
            }
        }

        /// <summary>Writes the HTML body to unpackDir\htmlFilename and its parts into unpackDir\partsSubdir, pointing "cid:" links at the written files.</summary>
        public bool UnpackHtml(string unpackDir, string htmlFilename, string partsSubdir)
        {
            if (_html == null) { LastErrorText = "No HTML body."; return false; }
            try
            {
                string html = _html;
                string partsDir = Path.Combine(unpackDir, partsSubdir);
                // Only parts read by LoadEml are written; inline parts added with AddRelatedBd are
                // not, although Chilkat's UnpackHtml writes a message's related items.
                if (_loadedParts.Count > 0) Directory.CreateDirectory(partsDir);
                for (int i = 0; i < _loadedParts.Count; i++)
                {
                    File.WriteAllBytes(Path.Combine(partsDir, _loadedParts[i].Key), _loadedParts[i].Value);
                    foreach (var id in _loadedIds)
                        if (id.Value == i) html = html.Replace("cid:" + id.Key, partsSubdir + "/" + _loadedParts[i].Key);
                }
                Directory.CreateDirectory(unpackDir);
                File.WriteAllText(Path.Combine(unpackDir, htmlFilename), html, Encoding.UTF8);
                return true;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is ArgumentException)
            {
                LastErrorText = ex.Message;
                return false;
            }
        }

        private void WalkPart(Dictionary<string, string> headers, string body)
        {
            string type = Header(headers, "content-type");
            string mediaType = type.Split(';')[0].Trim().ToLowerInvariant();
            if (mediaType.StartsWith("multipart/"))
            {
                string boundary = Param(type, "boundary");
                if (boundary.Length == 0) return;
                string[] pieces = body.Split(new[] { "--" + boundary }, StringSplitOptions.None);
                for (int i = 1; i < pieces.Length; i++)
                {
                    if (pieces[i].StartsWith("--")) break;
                    var h = ReadPart(pieces[i].TrimStart('\r', '\n'), out string b);
                    WalkPart(h, b);
                }
                return;
            }
            byte[] data = Decode(Header(headers, "content-transfer-encoding"), body);
            bool attached = Header(headers, "content-disposition").ToLowerInvariant().StartsWith("attachment");
            if (!attached && (mediaType == "text/html" || mediaType == "text/plain" || mediaType.Length == 0))
            {
                string charset = Param(type, "charset");
                Encoding enc;
                try { enc = charset.Length > 0 ? Encoding.GetEncoding(charset) : Encoding.GetEncoding(28591); }
                catch (ArgumentException) { enc = Encoding.UTF8; }
                if (mediaType == "text/html") { if (_html == null) _html = enc.GetString(data); }
                else if (_text == null) _text = enc.GetString(data);
                return;
            }
            string name = Param(Header(headers, "content-disposition"), "filename");
            if (name.Length == 0) name = Param(type, "name");
            name = name.Length == 0 ? "part" + (_loadedParts.Count + 1) : Path.GetFileName(name);
            // Parts read from a file, attachments included, go only to this list, so
            // NumAttachments does not change after LoadEml, whereas Chilkat counts the loaded
            // message's attachments.
            _loadedParts.Add(new KeyValuePair<string, byte[]>(name, data));
            string cid = Header(headers, "content-id").Trim('<', '>', ' ');
            if (cid.Length > 0) _loadedIds[cid] = _loadedParts.Count - 1;
        }

        /// <summary>Splits a part into its unfolded headers (lower-case names) and its body.</summary>
        private static Dictionary<string, string> ReadPart(string part, out string body)
        {
            var headers = new Dictionary<string, string>();
            int end = part.IndexOf("\r\n\r\n", StringComparison.Ordinal);
            int sep = 4;
            int lf = part.IndexOf("\n\n", StringComparison.Ordinal);
            if (end < 0 || (lf >= 0 && lf < end)) { end = lf; sep = 2; }
            if (end < 0) { end = part.Length; sep = 0; }
            body = part.Substring(Math.Min(part.Length, end + sep));
            string name = null;
            foreach (string line in part.Substring(0, end).Replace("\r\n", "\n").Split('\n'))
            {
                if (line.Length > 0 && (line[0] == ' ' || line[0] == '\t') && name != null) { headers[name] += " " + line.Trim(); continue; }
                int colon = line.IndexOf(':');
                if (colon <= 0) continue;
                name = line.Substring(0, colon).Trim().ToLowerInvariant();
                headers[name] = line.Substring(colon + 1).Trim();
            }
            return headers;
        }

        private static string Header(Dictionary<string, string> headers, string name) { return headers.TryGetValue(name, out string v) ? v : ""; }

        private static string Param(string header, string name)
        {
            foreach (string p in header.Split(';'))
            {
                int eq = p.IndexOf('=');
                if (eq > 0 && p.Substring(0, eq).Trim().Equals(name, StringComparison.OrdinalIgnoreCase)) return p.Substring(eq + 1).Trim().Trim('"');
            }
            return "";
        }

        private static byte[] Decode(string transferEncoding, string body)
        {
            var latin1 = Encoding.GetEncoding(28591);
            switch (transferEncoding.Trim().ToLowerInvariant())
            {
                case "base64":
                    return Convert.FromBase64String(new string(body.Where(c => !char.IsWhiteSpace(c)).ToArray()));
                case "quoted-printable":
                    var bytes = new List<byte>();
                    string s = body.Replace("=\r\n", "").Replace("=\n", "");
                    for (int i = 0; i < s.Length; i++)
                    {
                        if (s[i] == '=' && i + 2 < s.Length && Uri.IsHexDigit(s[i + 1]) && Uri.IsHexDigit(s[i + 2])) { bytes.Add(Convert.ToByte(s.Substring(i + 1, 2), 16)); i += 2; }
                        else bytes.Add((byte)s[i]);
                    }
                    return bytes.ToArray();
                default:
                    return latin1.GetBytes(body);
            }
        }

        public string GetHtmlBody() { return _html; }
        public string GetPlainTextBody() { return _text; }
        public void AddPlainTextAlternativeBody(string text) { _text = text; }

        /// <summary>A text/html content type makes the body the HTML body.</summary>
        public void SetTextBody(string body, string contentType)
        {
            if ((contentType ?? "").ToLowerInvariant().StartsWith("text/html")) _html = body;
            else _text = body;
        }

        public void AddHeaderField(string name, string value)
        {
            _headers.RemoveAll(h => string.Equals(h.Key, name, StringComparison.OrdinalIgnoreCase));
            _headers.Add(new KeyValuePair<string, string>(name, value));
        }

        public void SetReplacePattern(string pattern, string replacement) { _replace[pattern] = replacement; }

        public string AddFileAttachment(string path)
        {
            try
            {
                _attachments.Add(new KeyValuePair<string, byte[]>(Path.GetFileName(path), File.ReadAllBytes(path)));
                return MimeMapping(path);
            }
            catch (IOException ex) { LastErrorText = ex.Message; return null; }
            catch (UnauthorizedAccessException ex) { LastErrorText = ex.Message; return null; }
        }

        public void AddDataAttachment(string fileName, byte[] data) { _attachments.Add(new KeyValuePair<string, byte[]>(fileName, data)); }
        public void DropAttachments() { _attachments.Clear(); }

        /// <summary>Adds an inline part and returns its Content-ID for "cid:" links in the HTML body.</summary>
        public string AddRelatedBd(string fileName, BinData data)
        {
            _related.Add(new KeyValuePair<string, byte[]>(fileName, data.GetBinary()));
            return ContentIdOf(_related.Count - 1);
        }

        private static string ContentIdOf(int index) { return "part" + (index + 1) + ".related@local"; }

        private bool Add(List<MailAddress> list, string name, string address)
        {
            try { list.Add(new MailAddress(address, name)); return true; }
            catch (Exception ex) when (ex is FormatException || ex is ArgumentException) { LastErrorText = "Invalid address: " + address; return false; }
        }

        private string Replaced(string s)
        {
            if (s == null) return null;
            foreach (var r in _replace) s = s.Replace(r.Key, r.Value);
            return s;
        }

        private static string MimeMapping(string path) { return System.Web.MimeMapping.GetMimeMapping(path); }

        /// <summary>Builds the System.Net.Mail message MailMan sends or renders.</summary>
        internal MailMessage ToMailMessage()
        {
            var m = new MailMessage { From = new MailAddress(FromAddress, FromName), Subject = Replaced(Subject), SubjectEncoding = Encoding.UTF8 };
            foreach (var a in _to) m.To.Add(a);
            foreach (var a in _cc) m.CC.Add(a);
            foreach (var a in _bcc) m.Bcc.Add(a);
            if (ReplyTo.Length > 0) m.ReplyToList.Add(ReplyTo);
            foreach (var h in _headers)
                if (!h.Key.StartsWith("content-", StringComparison.OrdinalIgnoreCase)) m.Headers.Add(h.Key, h.Value);
            if (_html != null)
            {
                if (_text != null) m.AlternateViews.Add(AlternateView.CreateAlternateViewFromString(Replaced(_text), Encoding.UTF8, MediaTypeNames.Text.Plain));
                var html = AlternateView.CreateAlternateViewFromString(Replaced(_html), Encoding.UTF8, MediaTypeNames.Text.Html);
                for (int i = 0; i < _related.Count; i++)
                    html.LinkedResources.Add(new LinkedResource(new MemoryStream(_related[i].Value), MimeMapping(_related[i].Key)) { ContentId = ContentIdOf(i) });
                m.AlternateViews.Add(html);
            }
            else
            {
                m.Body = Replaced(_text ?? "");
                m.BodyEncoding = Encoding.UTF8;
            }
            foreach (var a in _attachments) m.Attachments.Add(new Attachment(new MemoryStream(a.Value), a.Key, MimeMapping(a.Key)));
            return m;
        }
    }
}
