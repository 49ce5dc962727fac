// Stands in for the Authorize.Net SDK's nameAndAddressType: a name and postal address.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class nameAndAddressType
    {
        public string firstName { get; set; }
        public string lastName { get; set; }
        public string company { get; set; }
        public string address { get; set; }
        public string city { get; set; }
        public string state { get; set; }
        public string zip { get; set; }
        public string country { get; set; }
    }
}
