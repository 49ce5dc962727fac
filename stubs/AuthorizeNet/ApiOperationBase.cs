// Stands in for the Authorize.Net SDK's ApiOperationBase: runs a request against the gateway. No gateway is reached: every request is declined with an error result.
using System.Collections.Generic;
using AuthorizeNet.Api.Contracts.V1;

namespace AuthorizeNet.Api.Controllers.Bases
{
    public abstract class ApiOperationBase<TQ, TS>
        where TQ : ANetApiRequest
        where TS : ANetApiResponse, new()
    {
        public static Environment RunEnvironment { get; set; }
        public static merchantAuthenticationType MerchantAuthentication { get; set; }

        private readonly TQ request;
        private TS response;
        private readonly List<string> results = new List<string>();

        protected ApiOperationBase(TQ apiRequest)
        {
            request = apiRequest;
        }

        /// <summary>
        /// The environment argument and RunEnvironment go unread in this stub, whereas the SDK's
        /// Execute posts the request to that environment's gateway.
        /// </summary>
        public void Execute(Environment environment = null)
        {
            if (request.merchantAuthentication == null) request.merchantAuthentication = MerchantAuthentication;
            string text = "The payment gateway is not available here; the request was declined.";
            results.Clear();
            results.Add(text);
            response = new TS
            {
                messages = new messagesType
                {
                    resultCode = messageTypeEnum.Error,
                    message = new[] { new messagesTypeMessage { code = "E00001", text = text } }
                }
            };
        }

        public TS GetApiResponse() { return response; }

        public messageTypeEnum GetResultCode()
        {
            return response == null ? messageTypeEnum.Error : response.messages.resultCode;
        }

        public List<string> GetResults() { return results; }
    }
}
