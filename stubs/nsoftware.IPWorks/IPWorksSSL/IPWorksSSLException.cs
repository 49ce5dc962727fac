// Stands in for nsoftware IP*Works SSL's IPWorksSSLException.
using System;

namespace nsoftware.IPWorksSSL
{
    public class IPWorksSSLException : Exception
    {
        public IPWorksSSLException(int code, string message) : base(message) { Code = code; }
        public int Code { get; }
    }
}
