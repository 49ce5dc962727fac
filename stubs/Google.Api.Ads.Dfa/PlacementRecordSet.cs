// Stands in for Google.Api.Ads.Dfa.v1_19.PlacementRecordSet: the placements a search returns.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class PlacementRecordSet
    {
        public Placement[] records { get; set; } = new Placement[0];
    }
}
