// Stands in for Google.Api.Ads.Dfa.v1_19.PlacementGroup: a DFA placement group (package).
namespace Google.Api.Ads.Dfa.v1_19
{
    public class PlacementGroup
    {
        public long id { get; set; }
        public string name { get; set; }
        public long dfaSiteId { get; set; }
        public long[] placementIds { get; set; } = new long[0];
        public PricingSchedule pricingSchedule { get; set; }
    }
}
