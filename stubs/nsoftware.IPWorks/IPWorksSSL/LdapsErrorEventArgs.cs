// Stands in for nsoftware IP*Works' LdapsErrorEventArgs: an error the component reports.
using System;

namespace nsoftware.IPWorksSSL
{
    public class LdapsErrorEventArgs : EventArgs
    {
        public LdapsErrorEventArgs(int errorCode, string description) { ErrorCode = errorCode; Description = description; }
        public int ErrorCode { get; }
        public string Description { get; }
    }
}
