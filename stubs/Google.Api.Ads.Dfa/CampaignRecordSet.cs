// Stands in for Google.Api.Ads.Dfa.v1_19.CampaignRecordSet: the campaigns a search returns.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class CampaignRecordSet
    {
        public Campaign[] records { get; set; } = new Campaign[0];
    }
}
