// Stands in for the Authorize.Net SDK's getMerchantDetailsResponse: the merchant's details.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class getMerchantDetailsResponse : ANetApiResponse
    {
    }
}
