// Stands in for the Authorize.Net SDK's createTransactionRequest: the request that runs a transaction.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class createTransactionRequest : ANetApiRequest
    {
        public transactionRequestType transactionRequest { get; set; }
    }
}
