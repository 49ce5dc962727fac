// Stands in for Google.Api.Ads.Dfa.v1_19.AdvertiserRecordSet: the advertisers a search returns.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class AdvertiserRecordSet
    {
        public Advertiser[] records { get; set; } = new Advertiser[0];
    }
}
