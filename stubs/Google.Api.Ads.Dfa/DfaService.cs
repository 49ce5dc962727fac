// Stands in for Google.Api.Ads.Dfa.Lib.DfaService: the signatures of the DFA services by API version.
namespace Google.Api.Ads.Dfa.Lib
{
    public static class DfaService
    {
        /// <summary>
        /// Only four service signatures are declared here, while the real library's v1_19 class
        /// lists many more DFA services than these.
        /// </summary>
        public static class v1_19
        {
            public static readonly ServiceSignature LoginRemoteService = new ServiceSignature(typeof(Dfa.v1_19.LoginRemoteService));
            public static readonly ServiceSignature CampaignRemoteService = new ServiceSignature(typeof(Dfa.v1_19.CampaignRemoteService));
            public static readonly ServiceSignature PlacementRemoteService = new ServiceSignature(typeof(Dfa.v1_19.PlacementRemoteService));
            public static readonly ServiceSignature AdvertiserRemoteService = new ServiceSignature(typeof(Dfa.v1_19.AdvertiserRemoteService));
        }
    }
}
