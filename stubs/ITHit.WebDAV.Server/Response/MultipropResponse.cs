// Stands in for ITHit's MultipropResponse (WebDAV server engine): HTTP 207 with one outcome per property.
using System.Collections.Generic;
using System.Linq;

namespace ITHit.WebDAV.Server.Response
{
    public class MultipropResponse : WebDAVResponse
    {
        private readonly List<PropResponse> _responses = new List<PropResponse>();

        public MultipropResponse() : base(207, "Multi-Status") { }

        public PropResponse[] Responses { get { return _responses.ToArray(); } }

        public void AddResponses(PropResponse[] responses)
        {
            if (responses != null) _responses.AddRange(responses.Where(r => r != null));
        }

        public override bool IsSuccess { get { return _responses.All(r => r.Response != null && r.Response.IsSuccess); } }
    }
}
