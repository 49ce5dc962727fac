// Stands in for the Authorize.Net SDK's getMerchantDetailsController: asks for the merchant's details (declined here, see ApiOperationBase).
using AuthorizeNet.Api.Contracts.V1;
using AuthorizeNet.Api.Controllers.Bases;

namespace AuthorizeNet.Api.Controllers
{
    public class getMerchantDetailsController : ApiOperationBase<getMerchantDetailsRequest, getMerchantDetailsResponse>
    {
        public getMerchantDetailsController(getMerchantDetailsRequest apiRequest) : base(apiRequest) { }
    }
}
