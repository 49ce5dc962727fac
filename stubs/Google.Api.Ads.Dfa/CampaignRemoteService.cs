// Stands in for Google.Api.Ads.Dfa.v1_19.CampaignRemoteService: the DFA campaign service, a remote service that is not reachable here.
using System;

namespace Google.Api.Ads.Dfa.v1_19
{
    public class CampaignRemoteService
    {
        public CampaignRecordSet getCampaignsByCriteria(CampaignSearchCriteria criteria)
        {
            throw new InvalidOperationException("The DFA campaign service is not available.");
        }
    }
}
