// Stands in for the Authorize.Net SDK's ItemChoiceType: what the merchant key in merchantAuthenticationType.Item is.
namespace AuthorizeNet.Api.Contracts.V1
{
    public enum ItemChoiceType
    {
        transactionKey
    }
}
