// Stands in for Chilkat's EmailBundle: the e-mails a mailbox read returned.
using System.Collections.Generic;

namespace Chilkat
{
    public class EmailBundle
    {
        private readonly List<Email> _emails = new List<Email>();

        public int MessageCount { get { return _emails.Count; } }

        public Email GetEmail(int index) { return index >= 0 && index < _emails.Count ? _emails[index] : null; }
        public bool AddEmail(Email email) { _emails.Add(email); return true; }

        public StringArray GetUidls()
        {
            var uidls = new StringArray();
            foreach (var e in _emails) uidls.Append(e.Uidl);
            return uidls;
        }
    }
}
