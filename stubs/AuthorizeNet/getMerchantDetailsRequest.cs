// Stands in for the Authorize.Net SDK's getMerchantDetailsRequest: the request for the merchant's details.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class getMerchantDetailsRequest : ANetApiRequest
    {
    }
}
