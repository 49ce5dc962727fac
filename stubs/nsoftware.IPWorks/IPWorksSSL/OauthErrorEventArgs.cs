// Stands in for nsoftware IP*Works SSL's OauthErrorEventArgs.
using System;

namespace nsoftware.IPWorksSSL
{
    public class OauthErrorEventArgs : EventArgs
    {
        public OauthErrorEventArgs(int errorCode, string description) { ErrorCode = errorCode; Description = description; }
        public int ErrorCode { get; }
        public string Description { get; }
    }
}
