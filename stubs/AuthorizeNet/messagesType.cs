// Stands in for the Authorize.Net SDK's messagesType: the result of a call.
namespace AuthorizeNet.Api.Contracts.V1
{
    public class messagesType
    {
        public messageTypeEnum resultCode { get; set; }
        public messagesTypeMessage[] message { get; set; }
    }
}
