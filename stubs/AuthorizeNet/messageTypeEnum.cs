// Stands in for the Authorize.Net SDK's messageTypeEnum: the result code of a call.
namespace AuthorizeNet.Api.Contracts.V1
{
    public enum messageTypeEnum
    {
        Ok,
        Error
    }
}
