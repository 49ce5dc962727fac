// Stands in for the Authorize.Net SDK's transactionResponseError: an error on a transaction's outcome.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class transactionResponseError
    {
        public string errorCode { get; set; }
        public string errorText { get; set; }
    }
}
