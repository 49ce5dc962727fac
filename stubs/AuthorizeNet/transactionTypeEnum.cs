// Stands in for the Authorize.Net SDK's transactionTypeEnum: the kind of transaction.
namespace AuthorizeNet.Api.Contracts.V1
{
    public enum transactionTypeEnum
    {
        authCaptureTransaction
    }
}
