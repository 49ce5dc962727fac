// Stands in for nsoftware IP*Works' LdapSearchResultEventArgs: the DN of one entry a search found.
using System;

namespace nsoftware.IPWorks
{
    public class LdapSearchResultEventArgs : EventArgs
    {
        public LdapSearchResultEventArgs(string dn) { DN = dn; }
        public string DN { get; }
    }
}
