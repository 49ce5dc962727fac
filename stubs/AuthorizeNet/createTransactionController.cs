// Stands in for the Authorize.Net SDK's createTransactionController: sends a createTransactionRequest (declined here, see ApiOperationBase).
using AuthorizeNet.Api.Contracts.V1;
using AuthorizeNet.Api.Controllers.Bases;

namespace AuthorizeNet.Api.Controllers
{
    public class createTransactionController : ApiOperationBase<createTransactionRequest, createTransactionResponse>
    {
        public createTransactionController(createTransactionRequest apiRequest) : base(apiRequest) { }
    }
}
