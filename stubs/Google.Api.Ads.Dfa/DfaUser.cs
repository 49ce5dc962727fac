// Stands in for Google.Api.Ads.Dfa.Lib.DfaUser: holds the user's credentials and hands out service clients.
using System;
using System.Collections.Generic;

namespace Google.Api.Ads.Dfa.Lib
{
    public class DfaUser
    {
        public DfaUser() : this(new Dictionary<string, string>()) { }

        public DfaUser(Dictionary<string, string> headers)
        {
            Headers = new Dictionary<string, string>(headers ?? new Dictionary<string, string>());
        }

        public Dictionary<string, string> Headers { get; }

        /// <summary>
        /// Unlike the library's DfaUser, which hands out a service set up for this user, this stub
        /// only calls Activator and never passes Headers on.
        /// </summary>
        public object GetService(ServiceSignature signature)
        {
            if (signature == null) throw new ArgumentNullException(nameof(signature));
            return Activator.CreateInstance(signature.ServiceType);
        }
    }
}
