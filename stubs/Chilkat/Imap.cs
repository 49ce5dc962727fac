// Stands in for Chilkat's Imap: no IMAP client is built here, so every call refuses and LastErrorText says why.
using System;

namespace Chilkat
{
    public class Imap : IDisposable
    {
        private const string NoImap = "IMAP is not available: this Chilkat stand-in reads no mailboxes.";

        public int Port { get; set; } = 143;
        public bool Ssl { get; set; }
        public string AuthMethod { get; set; } = "";
        public string LastErrorText { get; private set; } = "";

        /// <summary>
        /// Unlike Chilkat, which opens the IMAP connection here, this always returns false.
        /// </summary>
        public bool Connect(string host) { LastErrorText = NoImap; return false; }
        public bool Login(string user, string password) { LastErrorText = NoImap; return false; }
        public bool SelectMailbox(string mailbox) { LastErrorText = NoImap; return false; }
        public MessageSet Search(string criteria, bool bUid) { LastErrorText = NoImap; return null; }
        public MessageSet GetAllUids() { LastErrorText = NoImap; return null; }
        public EmailBundle FetchBundle(MessageSet set) { LastErrorText = NoImap; return null; }
        public Email FetchSingle(long id, bool bUid) { LastErrorText = NoImap; return null; }
        public bool SetFlag(long id, bool bUid, string flagName, int value) { LastErrorText = NoImap; return false; }
        public bool Expunge() { LastErrorText = NoImap; return false; }
        public void Dispose() { }
    }
}
