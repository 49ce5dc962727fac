// Stands in for the Authorize.Net SDK's transactionRequestType: one transaction to run.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class transactionRequestType
    {
        public string transactionType { get; set; }
        public paymentType payment { get; set; }
        public decimal amount { get; set; }
        public customerAddressType billTo { get; set; }
        public string currencyCode { get; set; }
        public lineItemType[] lineItems { get; set; }
    }
}
