// Stands in for Google.Api.Ads.Dfa.Lib.ServiceSignature: names the service class a DfaUser creates.
using System;

namespace Google.Api.Ads.Dfa.Lib
{
    public class ServiceSignature
    {
        public ServiceSignature(Type serviceType) { ServiceType = serviceType; }

        public Type ServiceType { get; }
    }
}
