// Stands in for the Authorize.Net SDK's bankAccountType: the bank account of an eCheck (ACH) payment.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class bankAccountType
    {
        public bankAccountTypeEnum accountType { get; set; }
        public string nameOnAccount { get; set; }
        public string routingNumber { get; set; }
        public string accountNumber { get; set; }
        public echeckTypeEnum echeckType { get; set; }
    }
}
