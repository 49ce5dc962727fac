// Stands in for Google.Api.Ads.Dfa.v1_19.AdvertiserRemoteService: the DFA advertiser service, a remote service that is not reachable here.
using System;

namespace Google.Api.Ads.Dfa.v1_19
{
    public class AdvertiserRemoteService
    {
        public AdvertiserRecordSet getAdvertisers(AdvertiserSearchCriteria criteria)
        {
            throw new InvalidOperationException("The DFA advertiser service is not available.");
        }
    }
}
