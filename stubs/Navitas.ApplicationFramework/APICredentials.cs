// Stands in for Navitas.ApplicationFramework's APICredentials: the GDS web-services account.
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Navitas.ApplicationFramework.Models.General
{
    [DataContract]
    public class APICredentials
    {
        [DataMember]
        public string APIMainID { get; set; }
        [DataMember]
        public string Username { get; set; }
        [DataMember]
        public string Password { get; set; }
        [DataMember]
        public string AmadeusWSAP { get; set; }
        [DataMember]
        public string WebServicesURLOverride { get; set; }
        [DataMember]
        public Dictionary<string, string> AmadeusTransVers { get; set; }
    }
}
