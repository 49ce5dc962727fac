// Stands in for Google.Api.Ads.Dfa.v1_19.PlacementGroupSearchCriteria: what a placement group search asks for.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class PlacementGroupSearchCriteria
    {
        public string searchString { get; set; }
        public long[] campaignIds { get; set; }
    }
}
