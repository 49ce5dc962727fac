// Stands in for ComponentSpace.SAML2.SAMLServiceProvider: the service-provider side of SAML single sign-on and logout. No identity provider is configured, so sign-on is refused and no logout message is ever received.
using System;
using System.Collections.Generic;
using System.Web;

namespace ComponentSpace.SAML2
{
    public static class SAMLServiceProvider
    {
        public static void InitiateSSO(HttpResponse response, string returnUrl, string partnerIdP)
        {
            throw new InvalidOperationException("No SAML identity provider is configured for '" + partnerIdP + "'.");
        }

        public static void ReceiveSSO(HttpRequest request, out bool isInResponseTo, out string partnerIdP, out string userName, out IDictionary<string, string> attributes, out string relayState)
        {
            throw new InvalidOperationException("No SAML response can be accepted: no identity provider is configured.");
        }

        public static void ReceiveSLO(HttpRequest request, out bool isRequest, out string logoutReason, out string partnerSP, out string relayState)
        {
            isRequest = false;
            logoutReason = null;
            partnerSP = null;
            relayState = null;
        }

        public static void SendSLO(HttpResponse response, string errorMessage)
        {
        }
    }
}
