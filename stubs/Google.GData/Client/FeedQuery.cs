// Stands in for Google Data API's FeedQuery (a retired Google service).
using System;

namespace Google.GData.Client
{
    public class FeedQuery
    {
        public FeedQuery() { }
        public FeedQuery(string baseUri) { if (!string.IsNullOrEmpty(baseUri)) Uri = new Uri(baseUri); }

        public Uri Uri { get; set; }
        public int NumberToRetrieve { get; set; }
    }
}
