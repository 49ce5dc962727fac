// Stands in for nsoftware IP*Works' LdapErrorEventArgs: an error the component reports.
using System;

namespace nsoftware.IPWorks
{
    public class LdapErrorEventArgs : EventArgs
    {
        public LdapErrorEventArgs(int errorCode, string description) { ErrorCode = errorCode; Description = description; }
        public int ErrorCode { get; }
        public string Description { get; }
    }
}
