// Stands in for the Authorize.Net SDK's transactionResponse: the outcome of one transaction.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class transactionResponse
    {
        public string transId { get; set; }
        public string responseCode { get; set; }
        public string authCode { get; set; }
        public transactionResponseMessage[] messages { get; set; }
        public transactionResponseError[] errors { get; set; }
    }
}
