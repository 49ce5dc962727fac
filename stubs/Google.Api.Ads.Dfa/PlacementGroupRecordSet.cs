// Stands in for Google.Api.Ads.Dfa.v1_19.PlacementGroupRecordSet: the placement groups a search returns.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class PlacementGroupRecordSet
    {
        public PlacementGroup[] records { get; set; } = new PlacementGroup[0];
    }
}
