// Stands in for the Authorize.Net SDK's paymentType: the means of payment (a bankAccountType or creditCardType).
namespace AuthorizeNet.Api.Contracts.V1
{
    public class paymentType
    {
        public object Item { get; set; }
    }
}
