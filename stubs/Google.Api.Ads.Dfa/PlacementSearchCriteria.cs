// Stands in for Google.Api.Ads.Dfa.v1_19.PlacementSearchCriteria: what a placement search asks for.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class PlacementSearchCriteria
    {
        public string searchString { get; set; }
        public long[] campaignIds { get; set; }
    }
}
