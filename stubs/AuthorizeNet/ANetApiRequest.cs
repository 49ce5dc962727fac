// Stands in for the Authorize.Net SDK's ANetApiRequest: the base of every request.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class ANetApiRequest
    {
        public merchantAuthenticationType merchantAuthentication { get; set; }
    }
}
