// Stands in for Google.Api.Ads.Dfa.v1_19.CampaignSearchCriteria: what a campaign search asks for.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class CampaignSearchCriteria
    {
        public ActiveFilter archiveFilter { get; set; }
    }
}
