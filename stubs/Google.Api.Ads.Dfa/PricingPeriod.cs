// Stands in for Google.Api.Ads.Dfa.v1_19.PricingPeriod: one priced period of a placement's pricing schedule.
using System;

namespace Google.Api.Ads.Dfa.v1_19
{
    public class PricingPeriod
    {
        public DateTime? startDate { get; set; }
        public DateTime? endDate { get; set; }
        public long units { get; set; }
        public double rateOrCost { get; set; }
        public string comments { get; set; }
    }
}
