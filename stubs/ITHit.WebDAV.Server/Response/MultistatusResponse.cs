// Stands in for ITHit's MultistatusResponse (WebDAV server engine): HTTP 207 with one outcome per item; a success when every outcome is.
using System.Collections.Generic;
using System.Linq;

namespace ITHit.WebDAV.Server.Response
{
    public class MultistatusResponse : WebDAVResponse
    {
        private readonly List<ItemResponse> _responses = new List<ItemResponse>();

        public MultistatusResponse() : base(207, "Multi-Status") { }

        public ItemResponse[] Responses { get { return _responses.ToArray(); } }

        public void AddResponses(ItemResponse[] responses)
        {
            if (responses != null) _responses.AddRange(responses.Where(r => r != null));
        }

        public override bool IsSuccess { get { return _responses.All(r => r.Response != null && r.Response.IsSuccess); } }
    }
}
