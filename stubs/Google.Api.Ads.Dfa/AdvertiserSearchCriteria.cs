// Stands in for Google.Api.Ads.Dfa.v1_19.AdvertiserSearchCriteria: what an advertiser search asks for.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class AdvertiserSearchCriteria
    {
        public string searchString { get; set; }
    }
}
