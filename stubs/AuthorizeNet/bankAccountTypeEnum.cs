// Stands in for the Authorize.Net SDK's bankAccountTypeEnum: the kind of bank account.
namespace AuthorizeNet.Api.Contracts.V1
{
    public enum bankAccountTypeEnum
    {
        checking,
        savings,
        businessChecking
    }
}
