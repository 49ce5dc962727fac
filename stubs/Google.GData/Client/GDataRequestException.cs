// Stands in for Google Data API's GDataRequestException (a retired Google service).
using System;

namespace Google.GData.Client
{
    public class GDataRequestException : Exception
    {
        public GDataRequestException(string message) : base(message) { }
        public string ResponseString { get { return Message; } }
    }
}
