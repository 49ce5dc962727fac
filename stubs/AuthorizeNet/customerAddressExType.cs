// Stands in for the Authorize.Net SDK's customerAddressExType: a customer address as a billing address.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class customerAddressExType : customerAddressType
    {
    }
}
