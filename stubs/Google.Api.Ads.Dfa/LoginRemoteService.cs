// Stands in for Google.Api.Ads.Dfa.v1_19.LoginRemoteService: the DFA sign-in service, a remote service that is not reachable here.
using System;

namespace Google.Api.Ads.Dfa.v1_19
{
    public class LoginRemoteService
    {
        public UserProfile authenticate(string userName, string password)
        {
            throw new InvalidOperationException("The DFA login service is not available.");
        }
    }
}
