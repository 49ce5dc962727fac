// Stands in for the Authorize.Net SDK's createTransactionResponse: the answer to a createTransactionRequest.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class createTransactionResponse : ANetApiResponse
    {
        public transactionResponse transactionResponse { get; set; }
    }
}
