// Stands in for Chilkat's MailMan: SMTP sending, checks and MIME rendering through System.Net.Mail; POP3 reading is refused (no POP3 client here).
using System;
using System.IO;
using System.Net;
using System.Net.Mail;
using System.Net.Security;
using System.Net.Sockets;
using System.Text;

namespace Chilkat
{
    public class MailMan : IDisposable
    {
        private const string NoPop3 = "POP3 is not available: this Chilkat stand-in reads no mailboxes.";

        public string SmtpHost { get; set; } = "";
        public int SmtpPort { get; set; } = 25;
        public string SmtpUsername { get; set; } = "";
        public string SmtpPassword { get; set; } = "";
        public string SmtpAuthMethod { get; set; } = "";
        public bool SmtpSsl { get; set; }
        public bool StartTLS { get; set; }
        public string OAuth2AccessToken { get; set; } = "";
        public int ConnectTimeout { get; set; } = 30;
        public string MailHost { get; set; } = "";
        public int MailPort { get; set; } = 110;
        public string PopUsername { get; set; } = "";
        public string PopPassword { get; set; } = "";
        public bool PopSsl { get; set; }
        public string LastErrorText { get; private set; } = "";

        public bool SendEmail(Email email)
        {
            LastErrorText = "";
            try
            {
                using (var m = email.ToMailMessage())
                using (var client = Client())
                {
                    client.Send(m);
                }
                return true;
            }
            catch (Exception ex) when (ex is SmtpException || ex is InvalidOperationException || ex is FormatException || ex is ArgumentException || ex is IOException)
            {
                LastErrorText = ex.Message + (ex.InnerException != null ? " " + ex.InnerException.Message : "");
                return false;
            }
        }

        /// <summary>The message as MIME text, written by System.Net.Mail into a scratch pickup folder.</summary>
        public string RenderToMime(Email email)
        {
            string dir = Path.Combine(Path.GetTempPath(), "chilkat-mime-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                using (var m = email.ToMailMessage())
                using (var client = new SmtpClient { DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, PickupDirectoryLocation = dir })
                {
                    client.Send(m);
                }
                foreach (string f in Directory.GetFiles(dir)) return File.ReadAllText(f);
                return "";
            }
            catch (Exception ex) when (ex is SmtpException || ex is FormatException || ex is ArgumentException || ex is IOException || ex is InvalidOperationException)
            {
                LastErrorText = ex.Message;
                return "";
            }
            finally { try { Directory.Delete(dir, true); } catch (IOException) { } }
        }

        /// <summary>True when the server greets with 220.</summary>
        public bool VerifySmtpConnection() { return Smtp(false); }

        /// <summary>True when the server accepts AUTH LOGIN (or XOAUTH2 with a token) for the user.</summary>
        public bool VerifySmtpLogin() { return Smtp(true); }

        /// <summary>
        /// Chilkat runs these POP3 calls against MailHost; here each one only fails and puts the
        /// reason in LastErrorText.
        /// </summary>
        public bool VerifyPopConnection() { return RefusePop(); }
        public bool VerifyPopLogin() { return RefusePop(); }
        public bool Pop3Connect() { return RefusePop(); }
        public bool Pop3Authenticate() { return RefusePop(); }
        public bool Pop3BeginSession() { return RefusePop(); }
        public bool Pop3EndSession() { return RefusePop(); }
        public bool DeleteByUidl(string uidl) { return RefusePop(); }
        public int CheckMail() { RefusePop(); return -1; }
        public EmailBundle CopyMail() { RefusePop(); return null; }
        public EmailBundle TransferMail() { RefusePop(); return null; }
        public EmailBundle GetAllHeaders(int numBodyLines) { RefusePop(); return null; }
        public Email FetchEmail(string uidl) { RefusePop(); return null; }

        public void Dispose() { }

        private bool RefusePop() { LastErrorText = NoPop3; return false; }

        private SmtpClient Client()
        {
            // SmtpClient's EnableSsl only upgrades the connection with STARTTLS, so SmtpSsl, which
            // in Chilkat means TLS from the first byte (as on port 465), gets STARTTLS here.
            var client = new SmtpClient(SmtpHost, SmtpPort) { EnableSsl = SmtpSsl || StartTLS, Timeout = ConnectTimeout * 1000 };
            // OAuth2AccessToken and SmtpAuthMethod are not read when sending, so only the username
            // and password reach SmtpClient, whereas Chilkat sends with XOAUTH2 when a token is
            // set.
            if (SmtpUsername.Length > 0) client.Credentials = new NetworkCredential(SmtpUsername, SmtpPassword);
            return client;
        }

        private bool Smtp(bool login)
        {
            LastErrorText = "";
            try
            {
                using (var tcp = new TcpClient())
                {
                    var connect = tcp.BeginConnect(SmtpHost, SmtpPort, null, null);
                    if (!connect.AsyncWaitHandle.WaitOne(ConnectTimeout * 1000)) { LastErrorText = "Timed out connecting to " + SmtpHost; return false; }
                    tcp.EndConnect(connect);
                    Stream stream = tcp.GetStream();
                    if (SmtpSsl) stream = Tls(stream);
                    var reader = new StreamReader(stream, Encoding.ASCII);
                    if (!Reply(reader).StartsWith("220")) return false;
                    if (!login) { Send(stream, "QUIT"); return true; }
                    Send(stream, "EHLO localhost");
                    if (!Reply(reader).StartsWith("250")) return false;
                    if (StartTLS && !SmtpSsl)
                    {
                        Send(stream, "STARTTLS");
                        if (!Reply(reader).StartsWith("220")) return false;
                        stream = Tls(stream);
                        reader = new StreamReader(stream, Encoding.ASCII);
                        Send(stream, "EHLO localhost");
                        if (!Reply(reader).StartsWith("250")) return false;
                    }
                    string reply;
                    if (OAuth2AccessToken.Length > 0)
                    {
                        Send(stream, "AUTH XOAUTH2 " + Convert.ToBase64String(Encoding.ASCII.GetBytes("user=" + SmtpUsername + "\u0001auth=Bearer " + OAuth2AccessToken + "\u0001\u0001")));
                        reply = Reply(reader);
                    }
                    else
                    {
                        // SmtpAuthMethod is not read: without a token this check always uses AUTH
                        // LOGIN, where Chilkat would use the chosen method, such as PLAIN or
                        // CRAM-MD5.
                        Send(stream, "AUTH LOGIN");
                        if (!Reply(reader).StartsWith("334")) return false;
                        Send(stream, Convert.ToBase64String(Encoding.UTF8.GetBytes(SmtpUsername)));
                        if (!Reply(reader).StartsWith("334")) return false;
                        Send(stream, Convert.ToBase64String(Encoding.UTF8.GetBytes(SmtpPassword)));
                        reply = Reply(reader);
                    }
                    Send(stream, "QUIT");
                    return reply.StartsWith("235");
                }
            }
            catch (Exception ex) when (ex is SocketException || ex is IOException || ex is System.Security.Authentication.AuthenticationException || ex is ArgumentException)
            {
                LastErrorText = ex.Message;
                return false;
            }
        }

        private Stream Tls(Stream inner)
        {
            var ssl = new SslStream(inner, false);
            ssl.AuthenticateAsClient(SmtpHost);
            return ssl;
        }

        private static void Send(Stream s, string line)
        {
            byte[] b = Encoding.ASCII.GetBytes(line + "\r\n");
            s.Write(b, 0, b.Length);
            s.Flush();
        }

        /// <summary>Reads a (possibly multi-line) reply; the last line's code decides. The reply is kept in LastErrorText when it is an error.</summary>
        private string Reply(StreamReader r)
        {
            string line;
            do { line = r.ReadLine() ?? ""; } while (line.Length > 3 && line[3] == '-');
            if (line.Length == 0 || line[0] == '4' || line[0] == '5') LastErrorText = line;
            return line;
        }
    }
}
