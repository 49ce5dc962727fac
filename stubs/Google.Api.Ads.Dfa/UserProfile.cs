// Stands in for Google.Api.Ads.Dfa.v1_19.UserProfile: what a DFA sign-in returns.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class UserProfile
    {
        public string token { get; set; }
        public string userName { get; set; }
    }
}
