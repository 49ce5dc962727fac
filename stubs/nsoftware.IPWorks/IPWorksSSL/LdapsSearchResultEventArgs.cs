// Stands in for nsoftware IP*Works' LdapsSearchResultEventArgs: the DN of one entry a search found.
using System;

namespace nsoftware.IPWorksSSL
{
    public class LdapsSearchResultEventArgs : EventArgs
    {
        public LdapsSearchResultEventArgs(string dn) { DN = dn; }
        public string DN { get; }
    }
}
