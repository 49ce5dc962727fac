// Stands in for the Authorize.Net SDK's creditCardType: the card of a card payment.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class creditCardType
    {
        public string cardNumber { get; set; }
        public string expirationDate { get; set; }
        public string cardCode { get; set; }
    }
}
