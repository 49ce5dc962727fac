// Stands in for the Authorize.Net SDK's paymentType: the means of payment (here a bankAccountType).
namespace AuthorizeNet.Api.Contracts.V1
{
    public class paymentType
    {
        public object Item { get; set; }
    }
}
