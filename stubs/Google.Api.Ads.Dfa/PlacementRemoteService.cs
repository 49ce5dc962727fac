// Stands in for Google.Api.Ads.Dfa.v1_19.PlacementRemoteService: the DFA placement service, a remote service that is not reachable here.
using System;

namespace Google.Api.Ads.Dfa.v1_19
{
    public class PlacementRemoteService
    {
        public PlacementGroupRecordSet getPlacementGroupsByCriteria(PlacementGroupSearchCriteria criteria)
        {
            throw new InvalidOperationException("The DFA placement service is not available.");
        }

        public PlacementRecordSet getPlacementsByCriteria(PlacementSearchCriteria criteria)
        {
            throw new InvalidOperationException("The DFA placement service is not available.");
        }
    }
}
