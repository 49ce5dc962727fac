// Stands in for the Authorize.Net SDK's lineItemType: one line of the order sent with a transaction.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class lineItemType
    {
        public string itemId { get; set; }
        public string name { get; set; }
        public decimal quantity { get; set; }
        public decimal unitPrice { get; set; }
    }
}
