// Stands in for Google.Api.Ads.Dfa.v1_19.Placement: a DFA placement.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class Placement
    {
        public long id { get; set; }
        public string name { get; set; }
        public long dfaSiteId { get; set; }
        public PricingSchedule pricingSchedule { get; set; }
    }
}
