// Stands in for Chilkat's Email: an outgoing message (addresses, bodies, headers, attachments) that MailMan sends through System.Net.Mail.
using System;
using System.Collections.Generic;
using System.IO;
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
