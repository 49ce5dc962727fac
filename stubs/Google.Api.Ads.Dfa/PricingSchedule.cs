// Stands in for Google.Api.Ads.Dfa.v1_19.PricingSchedule: the pricing schedule of a placement or placement group.
using System;

namespace Google.Api.Ads.Dfa.v1_19
{
    public class PricingSchedule
    {
        public DateTime startDate { get; set; }
        public DateTime endDate { get; set; }
        public int pricingType { get; set; }
        public PricingPeriod[] pricingPeriods { get; set; } = new PricingPeriod[0];
    }
}
