// Stands in for Google.Api.Ads.Dfa.v1_19.Campaign: a DFA campaign record.
using System;

namespace Google.Api.Ads.Dfa.v1_19
{
    public class Campaign
    {
        public long id { get; set; }
        public string name { get; set; }
        public long advertiserId { get; set; }
        public DateTime startDate { get; set; }
        public DateTime endDate { get; set; }
    }
}
