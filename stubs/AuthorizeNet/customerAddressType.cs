// Stands in for the Authorize.Net SDK's customerAddressType: a billing address with phone and e-mail.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class customerAddressType : nameAndAddressType
    {
        public string phoneNumber { get; set; }
        public string email { get; set; }
    }
}
